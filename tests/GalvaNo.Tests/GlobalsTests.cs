using System;
using System.Collections.Generic;
using System.Linq;
using TPDotNetDll.Templates;
using Xunit;

namespace GalvaNo.Tests
{
    public class GlobalsTests
    {
        [Fact]
        public void TemplatesAreOrderedBlankThenPinnedThenMostRecentlyUsed()
        {
            Func<string, TemplateGlobals.TEMPLATE_TYPE, bool, int, Template> make = (title, type, pinned, day) =>
                new Template { Title = title, Type = type, IsPinned = pinned, LastUsedTime = new DateTime(2026, 1, day) };
            var ordered = Globals.GetOrderedTemplateList(new List<Template> {
                make("Old", TemplateGlobals.TEMPLATE_TYPE.COMMON, false, 1), make("Zed", TemplateGlobals.TEMPLATE_TYPE.COMMON, true, 1),
                make("New", TemplateGlobals.TEMPLATE_TYPE.COMMON, false, 9), make("Blank", TemplateGlobals.TEMPLATE_TYPE.BLANK, false, 1),
                make("Ann", TemplateGlobals.TEMPLATE_TYPE.COMMON, true, 5) });
            Assert.Equal(new[] { "Blank", "Ann", "Zed", "New", "Old" }, ordered.Select(t => t.Title));
        }

        [Fact]
        public void RecentProjectPlacesNeedAllFourFields()
        {
            var place = new Place("/p/A.tpprj@@2@@Computer@@2@@/p@@2@@A.tpprj");
            Assert.True(place.IsValid());
            Assert.Equal(Globals.PLACE_TYPE.COMPUTER, place.Type);
            Assert.Equal("/p/A.tpprj", place.Path);
            Assert.False(new Place("/p/A.tpprj@@2@@Computer@@2@@/p").IsValid());
            Assert.False(new Place("/p/A.tpprj@@2@@Cloud@@2@@/p@@2@@A.tpprj").IsValid());
        }
    }
}
