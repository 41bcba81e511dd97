// Stand-in for the Office core library (Microsoft.Office.Core), not served: the ribbon control sizes and the
// command bars that the add-in queries. Office has no host here, so the command bars hold only the controls
// that code adds to them.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Microsoft.Office.Core
{
    public enum RibbonControlSize { RibbonControlSizeRegular, RibbonControlSizeLarge }

    public class CommandBarControl
    {
        public int Type { get; set; }
        public int Id { get; set; }
        public bool Enabled { get; set; } = true;
    }

    public class CommandBar
    {
        public List<CommandBarControl> Controls { get; } = new List<CommandBarControl>();

        // The first control of the given type and id; Type.Missing (or null) leaves a criterion out. Controls keep no tag
        // or visibility, so those criteria are not looked at.
        public CommandBarControl FindControl(object Type = null, object Id = null, object Tag = null, object Visible = null, object Recursive = null)
        {
            return Controls.FirstOrDefault(c => Matches(Type, c.Type) && Matches(Id, c.Id));
        }

        private static bool Matches(object wanted, object actual)
        {
            return wanted == null || wanted is System.Reflection.Missing || Equals(Convert.ChangeType(wanted, actual.GetType()), actual);
        }
    }

    public class CommandBars
    {
        private readonly Dictionary<string, CommandBar> _bars = new Dictionary<string, CommandBar>();

        public CommandBar this[object index]
        {
            get
            {
                string name = Convert.ToString(index);
                CommandBar bar;
                if (!_bars.TryGetValue(name, out bar))
                    _bars[name] = bar = new CommandBar();
                return bar;
            }
        }
    }
}
