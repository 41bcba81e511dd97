using System.Xml;

namespace VelvoMex
{
    /// <summary>
    /// One named statistics point, e.g. &lt;StatisticsPoint Name="Finding Mean" XValue="2" YValue="5"/&gt;.
    /// </summary>
    public class CStatisticsPoint
    {
        public string Name { get; set; }
        public double XValue { get; set; }
        public double YValue { get; set; }

        public CStatisticsPoint()
        {
            Name = "";
        }

        /// <summary>
        /// Reads only the attributes of the current element.
        /// </summary>
        public void FromXML(XmlReader reader)
        {
            while (reader.MoveToNextAttribute())
            {
                switch (reader.Name)
                {
                    case "Name":
                        Name = reader.Value;
                        break;
                    case "XValue":
                        XValue = Globals.ConvertToDouble(reader.Value);
                        break;
                    case "YValue":
                        YValue = Globals.ConvertToDouble(reader.Value);
                        break;
                }
            }
        }
    }
}
