// Stand-in for the cost tool's COM type library (TruePlanningApi_16_4): the types and members that the
// suite calls and that the interop fragments kept in 034, 036 and 023 do not declare. Called members only.
using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace TruePlanningApi_16_4
{
    /// <summary>The tool's application coclass: new Application() creates the stand-in ApplicationClass.</summary>
    [ComImport, Guid("3F5E72C6-12C2-47FE-ACD1-1C7179A3AB15"), CoClass(typeof(ApplicationClass))]
    public interface Application : IApplication { }

    public partial interface IApplication
    {
        Projects Projects { get; }
        Countries Countries { get; }
        GlobalEscalations GlobalEscalations { get; }
        Properties Properties { get; }
        /// <summary>Fills in the grid type's default options; set ColumnInfo after this call.</summary>
        void GetGridOptions(GridOptions GridOptions);
        DataSet GetDataSet(GridOptions GridOptions);
        object CreateDataSet(GridOptions GridOptions, object values);
        /// <summary>Calibrates the input against the target for each finding row of the file; grid 0 holds the results.</summary>
        DataSet RunBatchCalibrations(string FindingsFile, string InputName, string TargetName, string CostObjectName, double Tolerance, int Iterations, DateTime StartDate, DateTime EndDate);
    }

    public partial interface Project
    {
        CostObjects CostObjects { get; }
        Country Country { get; }
        decimal EstimatedCost { get; }
        object LastModified { get; }
        bool LockState { get; }
        int FiscalYear { get; }
        bool IsProjectResultDirty { get; }
        bool TPXLRun { get; set; }
        string BOEConfiguration { get; set; }
        Calibrations Calibrations { get; }
        Escalations Escalations { get; }
        TemplateWizards TemplateWizards { get; }
        WorksheetSets WorksheetSets { get; }
        void Calculate();
        void Save();
        void SaveAs(string filePath);
        void Export(string fileName, string path);
    }

    public partial interface Projects
    {
        Project ItemById(string Id);
    }

    public partial interface CostObjects
    {
        int Count { get; }
        CostObject this[int Index] { get; }
    }

    public partial interface CostObjectDefinition
    {
        bool IsParent { get; }
    }

    public partial interface Country
    {
        string Name { get; }
    }

    public partial interface GridOptions
    {
        void SetFeatureList(string featureListName, string Value);
    }

    public partial interface DataSet
    {
        /// <summary>Returns a two-dimensional array with one row per grid row.</summary>
        Array GetRowDescriptor(int gridIndex);
    }

    /// <summary>One cell of a data set grid.</summary>
    public interface Value { }

    public interface Activities : IEnumerable { }

    public interface Resources : IEnumerable { }

    public interface Resource
    {
        string Name { get; }
        string Id { get; }
        decimal EstimatedCost { get; }
        double LaborRequirement { get; }
        ResourceDefinition Definition { get; }
        Array EstimatedCostVector { get; }
        Array LaborRequirementVector { get; }
    }

    public interface ResourceDefinition
    {
        string Name { get; }
        string InternalName { get; }
        ResourceTypes ResourceType { get; }
    }

    public enum ResourceTypes { Labor, Material, OtherCost }

    public interface Metrics : IEnumerable { }

    public interface Metric
    {
        string Id { get; }
        string Name { get; }
        string Unit { get; }
        object Value { get; }
        MetricDefinition Definition { get; }
    }

    public interface MetricDefinition
    {
        string Name { get; }
        string InternalName { get; }
        DataTypes DataType { get; }
    }

    public interface Countries : IEnumerable { }

    public interface Escalations : IEnumerable { }

    public interface Escalation
    {
        string Name { get; }
    }

    public interface GlobalEscalations : IEnumerable
    {
        GlobalEscalation ItemByName(string Name);
    }

    public interface GlobalEscalation
    {
        string Name { get; }
        void Delete();
    }

    public interface Calibrations : IEnumerable { }

    public interface Calibration
    {
        string Name { get; }
        void Run();
        void Delete();
    }

    public interface TemplateWizards : IEnumerable { }

    public interface TemplateWizard
    {
        string Name { get; }
        WizardInputs Inputs { get; }
        void Run();
    }

    public interface WizardInputs : IEnumerable
    {
        WizardInput ItemByName(string Name);
    }

    public interface WizardInput
    {
        string Name { get; }
        object Value { get; set; }
    }

    public interface WorksheetSets : IEnumerable
    {
        void New(string Name, Country Country, Escalation Escalation);
    }

    public interface Properties
    {
        Property this[string Name] { get; }
    }

    public interface Property
    {
        object Value { get; set; }
    }
}
