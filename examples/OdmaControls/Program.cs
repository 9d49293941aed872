// Shows the ODMA part's dialogs and controls one at a time, each as its caller opens it, after the
// log-in (automatic, else the log-in dialog). Usage: OdmaControls.exe JOB [ARG]
//   controls BOOK      FilterControl and ListControl for the book: Search lists the items that fit
//                      the filter and prints it; picking a row prints its key
//   attributes ID      ShowAttributes of an ODMA id      edit ID   EditAttributes of it
//   select             SelectDoc (a PDF rendition shows its web link)
//   relitem FIELD      the related-item pick of a form field (COMPANY, TEXT2, ...)
//   sublevel BOOK      the search for a sub-level of a hierarchical book
using System;
using System.Windows.Forms;
using FenbeTra;
using FenbeTra.DornenoOdmaNamespace;

static class Program
{
    [STAThread]
    static int Main(string[] args)
    {
        if (args.Length < 1) { Console.Error.WriteLine("usage: OdmaControls.exe JOB [ARG]"); return 2; }
        var odma = new DornenoOdmaClass();
        odma.DoLogin(0);
        var env = mdlGlobal.CurrentEnvironment;
        if (env.User == null) { Console.WriteLine("not logged in"); return 1; }
        int r = 0;
        string arg = args.Length > 1 ? args[1] : "";
        switch (args[0])
        {
            case "controls": Application.Run(new ControlsForm(env, arg)); break;
            case "attributes": odma.ShowAttributes(arg, 0); break;
            case "edit": odma.EditAttributes(arg, 0); break;
            case "select": Console.WriteLine("select: " + odma.SelectDoc(ref r, 0, 0) + " (" + r + ")"); break;
            case "relitem":
                var pick = new frmSelectRelItem { Server = env.ServerObject, User = env.User, Field = arg };
                Console.WriteLine("result: " + pick.ShowDialog() + " book: " + pick.SelectedBookKey
                    + " items: " + string.Join(",", pick.Selection.ToArray()));
                break;
            case "sublevel":
                var search = new frmSelectRelItem { MaxOneSelection = true, Server = env.ServerObject };
                search.Text = mdlGlobal.LoadString("SELECT_SUB_LEVEL");
                search.HierarchicalRootBookToSearch = arg;
                Console.WriteLine("result: " + search.ShowDialog() + " path: " + search.SelectedHierarchicalBookPath);
                break;
            default: Console.Error.WriteLine("unknown job " + args[0]); return 2;
        }
        return 0;
    }
}

/// <summary>A form as the controls expect their parent: it has the Environment and the User.</summary>
public class ControlsForm : Form
{
    public clsEnvironment Environment { get; }
    public clsUser User => Environment.User;
    readonly FilterControl filter = new FilterControl { Dock = DockStyle.Top, Height = 200 };
    readonly FenbeTra.ListControl list = new FenbeTra.ListControl { Dock = DockStyle.Fill };

    public ControlsForm(clsEnvironment environment, string bookKey)
    {
        Environment = environment;
        Text = "Filter and list: " + bookKey;
        Width = 700; Height = 520;
        var search = new Button { Text = "Search", Dock = DockStyle.Top, Name = "btnSearch" };
        Controls.Add(list); Controls.Add(search); Controls.Add(filter);
        list.SelectedItemChanged += key => Console.WriteLine("selected: " + key);
        Load += (s, e) =>
        {
            filter.BookKey = bookKey;
            list.ItemProfile = filter.ItemProfile;
            search.PerformClick(); // all items of the book to begin with
        };
        search.Click += (s, e) =>
        {
            string where = filter.GetFilter("");
            Console.WriteLine("filter: " + where);
            if (where.StartsWith("INVALID"))
            {
                string[] invalid = where.Replace("INVALID ", "").Split('|');
                MessageBox.Show(this, mdlGlobal.LoadString("InvalidFilter").Replace("%1", invalid[0]).Replace("%2", invalid[1]), "JOIN Now", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }
            string sql = "IT_PARENT_KEY = '" + bookKey.Replace("'", "''") + "'" + (where.Length > 0 ? " AND " + where : "");
            list.DataSource = Environment.ServerObject.GetListItems("ITEM_KEY, " + filter.GetFields(""), sql, "", false);
        };
    }
}
