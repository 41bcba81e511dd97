using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace LicenseClientTool.Tests
{
    // The licence server stand-in refuses; each screen must show that refusal to the user.
    public class LicenseClientToolTests
    {
        private static T Field<T>(object form, string name)
        {
            return (T)form.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance).GetValue(form);
        }

        // Runs action; each message box it opens is read and closed. Returns the texts shown.
        private static List<string> MessagesWhile(Action action)
        {
            List<string> messages = new List<string>();
            Timer timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                foreach (Form form in Application.OpenForms)
                {
                    if (form.GetType().Name == "MessageBoxForm")
                    {
                        messages.Add(Field<string>(form, "msgbox_text"));
                        form.Close();
                        break;
                    }
                }
            };
            timer.Start();
            action();
            timer.Stop();
            return messages;
        }

        private static LicenseBorrow ShownBorrow()
        {
            LicenseBorrow borrow = new LicenseBorrow("network", "licsrv", "27000");
            borrow.Show();
            return borrow;
        }

        [Fact]
        public void DetailsSwitch_ShowsNoProductsFromARefusingServer()
        {
            object shown = null;
            bool closeLeftItOpen = false;
            Timer timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                foreach (Form form in Application.OpenForms)
                {
                    if (form is LicenseDetails)
                    {
                        // The window's own Close button ends it; should it stay, the next tick records that and closes it.
                        if (shown != null)
                        {
                            closeLeftItOpen = true;
                            form.Close();
                            break;
                        }
                        shown = Field<PropertyGrid>(form, "propertyGrid1").SelectedObject;
                        Field<Button>(form, "btnClose").PerformClick();
                        break;
                    }
                }
            };
            timer.Start();
            LicenseClientTool.Main(new[] { "-d" });
            timer.Stop();
            Products products = Assert.IsType<Products>(shown);
            Assert.Empty(products);
            Assert.False(closeLeftItOpen);
        }

        [Fact]
        public void Borrow_ShowsTheServersRefusal()
        {
            LicenseBorrow borrow = ShownBorrow();
            Field<TextBox>(borrow, "textBoxDaysToBorrow").Text = "3";
            List<string> messages = MessagesWhile(() => Field<Button>(borrow, "buttonBorrow").PerformClick());
            Assert.Single(messages);
            Assert.StartsWith("Error borrowing license:", messages[0]);
            Assert.Contains("Cannot connect to license server licsrv:27000.", messages[0]);
            Assert.True(Field<Button>(borrow, "buttonBorrow").Enabled);
            borrow.Close();
        }

        [Theory]
        [InlineData("15")]
        [InlineData("")]
        [InlineData("99999999999")]
        public void Borrow_RefusesDaysOutsideOneToFourteen(string days)
        {
            LicenseBorrow borrow = ShownBorrow();
            Field<TextBox>(borrow, "textBoxDaysToBorrow").Text = days;
            List<string> messages = MessagesWhile(() => Field<Button>(borrow, "buttonBorrow").PerformClick());
            Assert.Equal(new[] { "Days to borrow must be between 1 and 14 inclusive" }, messages);
            borrow.Close();
        }

        [Fact]
        public void Return_ShowsTheServersRefusal()
        {
            LicenseBorrow borrow = ShownBorrow();
            List<string> messages = MessagesWhile(() => Field<Button>(borrow, "buttonReturn").PerformClick());
            Assert.Single(messages);
            Assert.StartsWith("Error returning license:", messages[0]);
            borrow.Close();
        }

        [Fact]
        public void Agreement_ShowsTheTextAndRecordsOk()
        {
            LicenseAgreement agreement = new LicenseAgreement();
            agreement.Show();
            Assert.Contains("SOFTWARE LICENSE AGREEMENT", Field<RichTextBox>(agreement, "richTxtBoxLicenseAgreement").Text);
            Field<Button>(agreement, "btnOK").PerformClick();
            Assert.True(agreement.m_okClicked);
            Assert.False(agreement.Visible);
        }
    }
}
