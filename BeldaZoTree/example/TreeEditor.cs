// README example for 002: what a host program of the tree editor control BeldaZoTreeCtrl does. A
// form shows the control on a BeldaZoData with two categories of blocked numbers, the list in which
// the control's menus (right click) add, edit and remove categories as well as entries. At each
// change that the control reports (TreeDataChanged) the program prints the list as it now is.
using System;
using System.Linq;
using System.Windows.Forms;
using BeldaZoTree;

static class TreeEditor
{
    [STAThread]
    static void Main()
    {
        BeldaZoData data = new BeldaZoData();
        data.CallsBlocked.Add(NewCategory(1, "Family", "555-0100"));
        data.CallsBlocked.Add(NewCategory(2, "School"));

        BeldaZoTreeCtrl tree = new BeldaZoTreeCtrl { Dock = DockStyle.Fill, AppLockData = data, TreeType = LockTreeType.CallsBlockedList };
        tree.RefreshTree(true);
        tree.TreeDataChanged = () => Console.WriteLine(string.Join("; ",
            data.CallsBlocked.Select(c => c.GetText(1) + ": " + string.Join(", ", c.Sites.Select(s => s.GetText(1))))));
        Form form = new Form { Text = "Blocked numbers: right-click a category, an entry or the empty area" };
        form.Controls.Add(tree);
        Application.Run(form);
    }

    static Category NewCategory(int id, string name, params string[] entries)
    {
        Category cat = new Category { CategoryID = id, Checked = true };
        cat.Description.Add(new Descriptionitem(1, name));
        foreach (string entry in entries)
        {
            Site site = new Site { SiteID = cat.GetNextSiteID(), Checked = true };
            site.Description.Add(new Descriptionitem(1, entry));
            cat.Sites.Add(site);
        }
        return cat;
    }
}
