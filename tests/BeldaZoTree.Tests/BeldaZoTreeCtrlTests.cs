using System.Windows.Forms;
using BeldaZoTree;
using Xunit;

public class BeldaZoTreeCtrlTests
{
    [Fact]
    public void AddSiteAddsTheEnteredSiteToTheSelectedCategory()
    {
        BeldaZoData data = new BeldaZoData();
        Category cat = new Category();
        cat.CategoryID = 1;
        cat.Description.Add(new Descriptionitem(1, "Games"));
        data.Blocked.Add(cat);

        BeldaZoTreeCtrl tree = new BeldaZoTreeCtrl();
        tree.AppLockData = data;
        tree.TreeType = LockTreeType.BlockedList;
        tree.RefreshTree(true);
        tree.SelectedNode = tree.Nodes[0];

        // Answer the dialog that AddSite opens.
        Timer answer = new Timer();
        answer.Interval = 100;
        answer.Tick += (s, e) =>
        {
            foreach (Form f in Application.OpenForms)
            {
                EditCategory dialog = f as EditCategory;
                if (dialog != null)
                {
                    answer.Stop();
                    dialog.EnteredValue = "games.example";
                    dialog.DialogResult = DialogResult.OK;
                    return;
                }
            }
        };
        answer.Start();
        tree.AddSite();

        Assert.Equal("games.example", cat.Sites[0].GetText(1));
        Assert.True(cat.Sites[0].Checked);
        Assert.Equal("games.example", tree.Nodes[0].Nodes[0].Text);
    }

    [Fact]
    public void CheckingTheLastSiteChecksItsCategory()
    {
        BeldaZoData data = new BeldaZoData();
        Category cat = new Category();
        cat.CategoryID = 1;
        cat.Description.Add(new Descriptionitem(1, "Games"));
        Site site = new Site();
        site.Description.Add(new Descriptionitem(1, "games.example"));
        cat.Sites.Add(site);
        data.Blocked.Add(cat);

        BeldaZoTreeCtrl tree = new BeldaZoTreeCtrl();
        tree.AppLockData = data;
        tree.TreeType = LockTreeType.BlockedList;
        tree.RefreshTree(true);
        tree.Nodes[0].Nodes[0].Checked = true;

        Assert.True(site.Checked);
        Assert.True(cat.Checked);
    }
}
