using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using Act.UI;
using Xunit;

// The tests share the host's process-wide state (ACT_DATABASE, open forms), so they run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Samples.Tests
{
    internal static class Host
    {
        public const string User = "Sample User";

        public const string Records =
            "<contact TBL_CONTACT.FULLNAME='Sample User' TBL_CONTACT.CUST_Balance='1234.5'/>" +
            "<contact TBL_CONTACT.FULLNAME='Mary Jones' TBL_CONTACT.CUST_Balance='-250'/>" +
            "<contact/>" +
            "<group TBL_GROUP.NAME='Sales East'/><group TBL_GROUP.NAME='Sales West'/><group TBL_GROUP.NAME='Support'/>" +
            "<company TBL_COMPANY.NAME='Acme Ltd'/><company TBL_COMPANY.NAME='Blue River Foods'/>";

        /// <summary>Writes a database of these records, each given an ID, and names it in ACT_DATABASE.</summary>
        public static string Database(string records = Records)
        {
            XElement database = XElement.Parse("<database>" + records + "</database>");
            foreach (XElement record in database.Elements())
                record.SetAttributeValue("ID", Guid.NewGuid());
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
            database.Save(file);
            Environment.SetEnvironmentVariable("ACT_DATABASE", file);
            return file;
        }

        /// <summary>A host as act7 starts it: these plug-ins loaded, then logged on to a database of these records.</summary>
        public static ActApplication Start(Assembly plugins = null, string records = Records)
        {
            Database(records);
            var app = new ActApplication();
            act7.Program.LoadPlugins(app, plugins?.Location);
            app.LogOn(User);
            return app;
        }

        /// <summary>Runs the action and, from a timer while a dialog's loop runs, answers the first open form that answer takes.</summary>
        public static T Answer<T>(Action action, Func<Form, T> answer) where T : class
        {
            T result = null;
            using (var timer = new Timer { Interval = 100 })
            {
                timer.Tick += (sender, e) => result = result ?? System.Windows.Forms.Application.OpenForms.Cast<Form>().Select(answer).FirstOrDefault(r => r != null);
                timer.Start();
                action();
            }
            return result;
        }

        /// <summary>The text of the message box that the action shows, which is then closed; null if none.</summary>
        public static string Message(Action action) => Answer(action, form =>
        {
            if (form.GetType().Name != "MessageBoxForm")
                return null;
            form.Close();
            return (string)form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        });
    }
}
