using System;
using System.IO;
using System.Linq;
using System.Xml;
using WeldeMex.Aceit.AceEngine;
using Xunit;

namespace AceEngine.Tests
{
    public class RiskTests
    {
        [Fact]
        public unsafe void SpecificationPairsLowAndHighParametersAndKeepsItsCdf()
        {
            var engine = new EngineRiskSpec();
            var spec = new RiskSpecification(engine.Slot);
            Assert.True(spec.AddParameter(RiskParameter.KindOfEnum.PEPosition, RiskParameter.PresetEnum.PELow));
            Assert.Equal(RiskParameter.PresetEnum.PELow, spec.PEPosition);
            spec.AddRelatedParameter(RiskParameter.KindOfEnum.HighPercentile);
            Assert.Equal(new[] { RiskParameter.KindOfEnum.PEPosition, RiskParameter.KindOfEnum.HighValue, RiskParameter.KindOfEnum.HighRelativePE },
                spec.Parameters.Select(p => p.Kind).ToArray());
            Assert.False(spec.HasValue(RiskParameter.KindOfEnum.HighValue));
            spec.RemoveRelatedParameter(RiskParameter.KindOfEnum.HighValue);
            Assert.Equal(new[] { RiskParameter.KindOfEnum.PEPosition }, spec.Parameters.Select(p => p.Kind).ToArray());

            spec.IsDiscrete = true;
            Assert.True(spec.HasParameter(RiskParameter.KindOfEnum.Reference));
            var cdf = new RiskCDF(engine.Slot);
            Assert.True(cdf.IsDiscrete);
            spec.IsDiscrete = false;
            Assert.False(cdf.IsDiscrete);

            spec.CDFSize = 2;
            spec[1] = new RiskCDFEntry(0.9, 1.2, 150);
            Assert.Equal(150, spec[1].Value);
            Assert.True(double.IsNaN(spec[0].Confidence));
            spec.Reset();
            spec.UpdateParams();
            Assert.Empty(spec.Parameters);
        }

        [Fact]
        public unsafe void StatisticsReadTheDrawsAndGiveAnOutputCdf()
        {
            var results = new EngineRiskRow(100, new double[] { 120, 100, 140, 110, 130 });
            var stats = new RiskStatistics(results.Slot, 0);
            Assert.Equal(120, stats.Mean, 9);
            Assert.Equal(1.2, stats.get_Mean(RiskStatistics.ResultTypeEnum.Factor), 9);
            Assert.Equal(Math.Sqrt(250), stats.StdDeviation, 9);
            Assert.Equal(110, stats.GetCost(0.25), 9);
            Assert.Equal(125, stats.GetCost(0.625, RiskStatistics.ResultTypeEnum.Percent), 9);
            Assert.Equal(0.6, stats.GetConfidence(125), 9);
            Assert.Equal(3, stats.GetRankOrder(0));
            Assert.Equal(110, stats.GetOutputDraw(1));

            RiskSpecification cdf = stats.GetOutputCDF();
            Assert.False(cdf.IsLinked);
            Assert.Equal(0.5, cdf[9].Confidence, 9);
            Assert.Equal(120, cdf[9].Value, 9);
            Assert.Null(new RiskStatistics(new EngineRiskRow(100, new double[] { 100, 100 }).Slot, 0).GetOutputCDF());
        }

        [Fact]
        public void DistributionGroupsAreKeptOncePerName()
        {
            var generator = new DistributionGenerator();
            RiskGroup labor = generator.AddGroup("Labor");
            Assert.Same(labor, generator.AddGroup("Labor"));
            Assert.NotSame(labor, generator.AddGroup("Material"));
            labor.Dispose();
            labor.Dispose();
            generator.Dispose();
        }
    }

    public class CompatibilityTests
    {
        [Fact]
        public void ConsequenceIsReadAndWrittenWithTheEngineTags()
        {
            var document = new XmlDocument();
            document.LoadXml("<FutureCompatibilityConsequence StartingWithBuild=\"2.5\" Severity=\"Fatal\" BlockingLevel=\"Save\" Message=\"Needs 2.5\" RtfHelpID=\"7\" />");
            var consequence = new FutureCompatibilityConsequence();
            consequence.Deserialize(document.DocumentElement);
            Assert.Equal(new Version(2, 5), consequence.MinVersion);
            Assert.Equal(CompatibilityError.SeverityEnum.Fatal, consequence.Severity);
            Assert.Equal(FutureCompatibilityConsequence.BlockingLevelEnum.Save, consequence.BlockingLevel);
            Assert.Equal(7, consequence.RtfHelpID);

            var text = new StringWriter();
            using (XmlWriter writer = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true }))
                consequence.Serialize(writer);
            Assert.Equal(document.DocumentElement.OuterXml, text.ToString());

            var information = new FutureCompatibilityInformation();
            information.RtfHelpDictionary[7] = "help";
            text = new StringWriter();
            using (XmlWriter writer = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true }))
                information.Serialize(writer);
            Assert.Equal("<FutureCompatibilityInformation><FutureCompatibilityItemList /><RtfHelpItemList><RtfHelpItem Id=\"7\">aGVscA==</RtfHelpItem></RtfHelpItemList></FutureCompatibilityInformation>", text.ToString());
        }
    }
}
