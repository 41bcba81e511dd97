/*
 * Empty public class with no members or behavior.
 */
namespace EMViewerLib
{
    public class Class1
    {
    }
}
