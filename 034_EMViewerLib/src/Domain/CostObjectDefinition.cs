namespace EMViewerLib.Domain
{
    public class CostObjectDefinition
    {
        public string Name { get; set;  }
    }
}
