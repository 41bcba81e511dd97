using System;

namespace ValdeTo.Model
{
    /// <summary>
    /// The finding the user picked and the data set it came from; handed to the host as JSON.
    /// </summary>
    public class SelectedFinding
    {
        public FindingDataSet FindingDataSet { get; set; } = new FindingDataSet();
        public Finding Finding { get; set; } = new Finding();

        public void Clear()
        {
            FindingDataSet = new FindingDataSet();
            Finding = new Finding();
        }
    }

    /// <summary>A row of the DataSet cache table.</summary>
    public class FindingDataSet
    {
        public Guid Id { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public string Tags { get; set; }
        public string DatabaseType { get; set; }
        public string ConnectionString { get; set; }
        public string TimeStamp { get; set; }
    }

    /// <summary>A row of a data set's Findings table.</summary>
    public class Finding
    {
        public string Id { get; set; }
        public string DataSourceId { get; set; }
        public string Name { get; set; }
        public long Observations { get; set; }
        public string Description { get; set; }
        public string FilterConditions { get; set; }
    }
}
