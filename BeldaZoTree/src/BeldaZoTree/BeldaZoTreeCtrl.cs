/*
 * Shows one of the category lists of a BeldaZoData object as a two-level TreeView, with categories
 * at the root and sites, programs or numbers beneath them, and keeps node check states and the
 * model's Checked flags in step. The host sets AppLockData, TreeType and LanguageID and then calls
 * RefreshTree, which merges the list into the existing nodes by display text instead of rebuilding
 * them. Checking a node cascades to its children or updates its parent in BeldaZoTree_AfterCheck,
 * and the IsRecursive flag, shared with RefreshTree, keeps programmatic check changes from
 * cascading again. The context-menu handlers and their public wrappers open an EditCategory
 * dialog, change the list, raise TreeDataChanged and call RefreshTree(false). Selecting a node
 * records CurrentCategoryID and CurrentSiteID and raises TreeNodeChanged.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Collections.Generic;

namespace BeldaZoTree
{
    public partial class BeldaZoTreeCtrl : TreeView
    {
        #region Data Members
        private string AnonymizerProxyStr = "Anonymizers Proxy";
        private string DownloadingStr = "Downloading";
        private string DrugsStr = "Drugs";
        private string EmailStr = "Email";
        private string GamblingStr = "Gambling";
        private string GamesStr = "Games";
        private string JobSitesStr = "Job Sites";
        private string SearchStr = "Search";
        private string ShoppingStr = "Shopping";
        private string SocialNetworksStr = "Social Networks";
        private string SportsStr = "Sports";
        private string StreamingVideoStr = "Streaming Video";
        private string WhiteListStr = "WhiteList";
        private string ProgramEXEStr = "Program EXE";
        private string ProgramTitlesStr = "Program Titles";
        private string KeywordsStr = "Keywords";
        private string LiveCamsStr = "Live Cams";
        private string PaidStr = "Paid";
        private string PicturesStr = "Pictures";
        private string StoriesStr = "Stories";
        private string TorrentsandShareStr = "Torrents and Share";
        private string VideoSitesStr = "Video Sites";

        private Dictionary<int, string> LanguagesFld = new Dictionary<int, string>();

        /// <summary>
        /// Null until the host sets AppLockData; while it is null, CategoriesList returns null, so
        /// refreshes do nothing and every menu handler returns at once.
        /// </summary>
        private BeldaZoData beldaZoGlobalObject=null;
        /// <summary>
        /// Picks which list CategoriesList returns and whether site icons use the white-list pair
        /// (3/4) or the other pair (2/1).
        /// </summary>
        private LockTreeType TreeTypeFld;
        /// <summary>
        /// While true, BeldaZoTree_AfterCheck returns at once; RefreshTree sets it for the whole
        /// merge, and AfterCheck sets it around its own parent update.
        /// </summary>
        private bool IsRecursive;
        #endregion
        public BeldaZoTreeCtrl()
        {
            // Must come first, because the TreeType setter below writes tsAddSite.Text and the
            // menu item only exists after InitializeComponent.
            InitializeComponent();
            LanguageID = 1;
            // -1 in both IDs means nothing is selected yet; AfterSelect replaces them.
            CurrentCategoryID = -1;
            CurrentSiteID = -1;
            TreeDataChanged = null;
            beldaZoGlobalObject = null;
            TreeType = LockTreeType.BlockedList;
            // The TreeView orders sibling nodes with this comparer whenever it sorts them.
            this.TreeViewNodeSorter = new TreeNodeSorter();
        }
        #region Properties
        public int LanguageID { get; set; }

        public int CurrentCategoryID { get; set; }
        public int CurrentSiteID { get; set; }

        /// <summary>
        /// Setting the type does not rebuild the nodes; the host has to call RefreshTree
        /// afterwards.
        /// </summary>
        public LockTreeType TreeType
        {
            get { return TreeTypeFld; }
            set 
            {
                TreeTypeFld = value;
                // Only ProgramsList and CallsBlockedList change the menu text; any other type
                // leaves tsAddSite.Text as an earlier assignment or the designer left it.
                if (TreeTypeFld == LockTreeType.ProgramsList)
                {
                    this.tsAddSite.Text = "Add Program";
                }
                else if (TreeTypeFld == LockTreeType.CallsBlockedList)
                {
                    this.tsAddSite.Text = "Add Number";
                }
            }
        }

        public Dictionary<int, string> Languages
        {
            get { return LanguagesFld; }
            set { LanguagesFld = value; }
        }
        
        public BeldaZoData AppLockData
        {
            get { return beldaZoGlobalObject; }
            set { beldaZoGlobalObject = value; }
        }

        /// <summary>
        /// Returns null when no data object is set or when TreeType matches none of the five cases;
        /// callers use the result both to read the categories and to add, sort and remove them.
        /// </summary>
        private List<Category> CategoriesList 
        {
            get
            {
                List<Category> retList = null;

                if (beldaZoGlobalObject != null)
                {
                    switch (TreeType)
                    {
                        case LockTreeType.BlockedList:
                            retList = beldaZoGlobalObject.Blocked;
                            break;
                        case LockTreeType.WhiteList:
                            retList = beldaZoGlobalObject.WhiteList;
                            break;
                        case LockTreeType.PornList:
                            retList = beldaZoGlobalObject.PornSites;
                            break;
                        case LockTreeType.ProgramsList:
                            retList = beldaZoGlobalObject.Programs;
                            break;
                        case LockTreeType.CallsBlockedList:
                            retList = beldaZoGlobalObject.CallsBlocked;
                            break;
                    }
                }
                return retList;
            }
        }
        #endregion
        #region Methods
        /// <summary>
        /// Clears and rebuilds every node from CategoriesList, adding nodes by text only, without a
        /// key. Categories get image 0; white-list sites get 3 ("ThumbsUp.png") when checked and 4
        /// ("Globe.png") when not, and other sites get 2 ("Close.png") or 1 ("Symbol Check 2.png").
        /// </summary>
        public void RefreshTree3()
        {
            if (CategoriesList != null)
            {
                Nodes.Clear();
                foreach (Category cat in CategoriesList)
                {
                    TreeNode catNode = Nodes.Add(cat.GetText(LanguageID));
                    catNode.Tag = cat;

                    catNode.Checked = (cat.Checked);
                    catNode.ImageIndex = catNode.SelectedImageIndex = 0;

                    foreach (Site s in cat.Sites)
                    {
                        TreeNode siteNode = catNode.Nodes.Add(s.GetText(LanguageID));
                        siteNode.Tag = s;

                        siteNode.Checked = (s.Checked);

                        if(TreeTypeFld == LockTreeType.WhiteList)
                        {
                            siteNode.SelectedImageIndex = siteNode.ImageIndex = (s.Checked) ? 3 : 4;
                        }
                        else
                        {
                            siteNode.SelectedImageIndex = siteNode.ImageIndex = (s.Checked) ? 2 : 1;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Merges CategoriesList into the current nodes, using each item's text in LanguageID as
        /// both the node key and the node text. Matching nodes are reused, missing ones are added,
        /// and nodes left unmatched are removed. For example, if the tree holds "Games" and "Email"
        /// and the list holds "Email" and "Search", Email is reused, Search is added and becomes
        /// the selection, and Games is removed. With bClear true, every node is recreated and the
        /// selection is not restored.
        /// </summary>
        public void RefreshTree(bool bClear)
        {
            // IsRecursive stops BeldaZo_AfterCheck from acting while Checked is set from the data
            // below. Without it, every assignment would cascade to children and parents, write
            // back into the model and raise TreeDataChanged.
            IsRecursive = true;
            this.SuspendLayout();
            if (CategoriesList != null)
            {
                if (bClear)
                {
                    Nodes.Clear();
                }
                // Starts from the current selection, so when nothing new is added the same node
                // stays selected.
                TreeNode selectedNodeByCategoryID = SelectedNode;

                // Each name still left in this list after the loop has no category in the data and
                // is removed below.
                List<string> allCategoryNames = new List<string>();
                foreach (TreeNode node in Nodes)
                {
                    allCategoryNames.Add(node.Text);
                }
                bool newCategoryAdded = false;
                string sText = "";

                foreach (Category cat in CategoriesList)
                {
                    newCategoryAdded = false;
                    sText = cat.GetText(LanguageID);
                    // Looks only at root nodes, matching on the Name key, so only nodes that were
                    // added with a key are found. If two categories share a text, both map onto
                    // the first node found.
                    TreeNode[] nodeCats = Nodes.Find(sText, false);
                    TreeNode catNode = null;
                    if (nodeCats.Length > 0)
                    {
                        catNode = nodeCats[0];
                        allCategoryNames.Remove(sText);
                    }
                    if (catNode == null)
                    {
                        // The key is set to the text so that Find matches this node on later
                        // refreshes.
                        catNode = Nodes.Add(sText, sText);
                        // A newly added category becomes the selection candidate, and sites added
                        // under it do not replace it.
                        selectedNodeByCategoryID = catNode;
                        newCategoryAdded = true;
                    }
                    catNode.Tag = cat;

                    // Runs while IsRecursive is true, so AfterCheck neither cascades this value
                    // nor writes it back.
                    catNode.Checked = (cat.Checked);
                    catNode.ImageIndex = catNode.SelectedImageIndex = 0;

                    List<string> allSitesNames = new List<string>();
                    foreach (TreeNode node in catNode.Nodes)
                    {
                        allSitesNames.Add(node.Text);
                    }
                    foreach (Site s in cat.Sites)
                    {
                        sText = s.GetText(LanguageID);

                        nodeCats = catNode.Nodes.Find(sText, false);
                        TreeNode siteNode = null;
                        if (nodeCats.Length > 0)
                        {
                            siteNode = nodeCats[0];
                            allSitesNames.Remove(sText);
                        }
                        if (siteNode == null)
                        {
                            siteNode = catNode.Nodes.Add(sText, sText);
                            // Under an existing category, the most recently added site becomes the
                            // selection, so a site just added from the menu ends up selected.
                            if (newCategoryAdded == false)
                            {
                                selectedNodeByCategoryID = siteNode;
                            }
                        }
                        siteNode.Tag = s;
                        siteNode.Checked = (s.Checked);
                        if (TreeTypeFld == LockTreeType.WhiteList)
                        {
                            siteNode.SelectedImageIndex = siteNode.ImageIndex = (s.Checked) ? 3 : 4;
                        }
                        else
                        {
                            siteNode.SelectedImageIndex = siteNode.ImageIndex = (s.Checked) ? 2 : 1;
                        }
                    }
                    // Removes child nodes whose text no longer matches any site. Empty names are
                    // dropped from the list without calling RemoveByKey.
                    while (allSitesNames.Count > 0)
                    {
                        if (!string.IsNullOrEmpty(allSitesNames[0]))
                        {
                            catNode.Nodes.RemoveByKey(allSitesNames[0]);
                        }
                        allSitesNames.RemoveAt(0);
                    }
                }
                while (allCategoryNames.Count > 0)
                {
                    if (!string.IsNullOrEmpty(allCategoryNames[0]))
                    {
                        Nodes.RemoveByKey(allCategoryNames[0]);
                    }
                    allCategoryNames.RemoveAt(0);
                }

                // Skipped when bClear is true.
                if ((selectedNodeByCategoryID != null)&& (bClear == false))
                {
                    SelectedNode = selectedNodeByCategoryID;
                }
            }
            this.ResumeLayout();
            IsRecursive = false;
        }

        /// <summary>
        /// Re-texts every node for the current LanguageID, for example after a language switch.
        /// Every root Tag must be a Category and every child Tag a Site, or the cast throws. Only
        /// Text changes; the Name keys that RefreshTree matches on keep their earlier values.
        /// </summary>
        public void RefreshTreeTitles()
        {
            foreach (TreeNode node in Nodes)
            {
                Category cat = (Category)node.Tag;
                node.Text = cat.GetText(LanguageID);
                foreach (TreeNode child in node.Nodes)
                {
                    Site s = (Site)child.Tag;
                    child.Text = s.GetText(LanguageID);
                }
            }
        }
        /// <summary>
        /// These wrappers call the menu handlers with null arguments; the handlers ignore them and
        /// act on SelectedNode, so the right node must be selected first.
        /// </summary>
        public void AddCategory()
        {
            tsEAAddCategory_Click(null, null);
        }
        
        public void EditCategory()
        {
            tsEditCat_Click(null, null);
        }
        
        public void RemovesCategory()
        {
            tsDeleteCat_Click(null, null);
        }
        
        public void AddSite()
        {
            tsAddSite_Click(null, null);
        }
        
        public void EditSite()
        {
            tsEditSite_Click(null, null);
        }
        
        public void RemovesSite()
        {
            tsDeleteSite_Click(null, null);
        }
        #endregion
        /// <summary>
        /// Each assignment raises AfterCheck for that child, which updates the child's
        /// Site.Checked, its icon and its parent. While the loop runs, the parent can be unchecked
        /// for a moment, because its children are still mixed, and is checked again once the last
        /// child matches.
        /// </summary>
        private void CheckAllChildNodes(TreeNode treeNode, bool nodeChecked)
        {
            foreach (TreeNode node in treeNode.Nodes)
            {
                node.Checked = nodeChecked;
                if (node.Nodes.Count > 0)
                {
                    // If the current node has child nodes, call the CheckAllChildsNodes method recursively.
                    this.CheckAllChildNodes(node, nodeChecked);
                }
            }
        }

        /// <summary>
        /// Returns 1 if all children are checked, 2 if all are unchecked and 0 if they are mixed.
        /// With three children of which two are checked, it returns 0. A node with no children
        /// returns 1, because both counts equal zero.
        /// </summary>
        private int DoAllHaveSameStatus(TreeNode treeNode)
        {
            int countChecked = 0;
            int countUnChecked = 0;
            int countNodes = 0;
            foreach (TreeNode node in treeNode.Nodes)
            {
                countNodes++;
                if (node.Checked)
                {
                    countChecked++;
                }
                else
                {
                    countUnChecked++;
                }
            }
            if (countChecked == countNodes)
            {
                return 1;//true
            }
            else if (countUnChecked == countNodes)
            {
                return 2;//false
            }
            return 0;
        }

        /// <summary>
        /// A parent node pushes its new state down to its children. A leaf recomputes its parent,
        /// which ends up checked only when every sibling is checked. Either way, the node's own
        /// icon and model flag are updated and TreeDataChanged is raised.
        /// </summary>
        private void BeldaZoTree_AfterCheck(object sender, TreeViewEventArgs e)
        {
            if (IsRecursive)
            {
                return;
            }

            if (e.Node.Nodes.Count > 0)
            {
                this.CheckAllChildNodes(e.Node, e.Node.Checked);
            }
            else
            {
                TreeNode ParentNode = e.Node.Parent;
                if (ParentNode != null)
                {
                    // Results 2 (all unchecked) and 0 (mixed) both uncheck the parent; only 1
                    // checks it.
                    int nC = this.DoAllHaveSameStatus(ParentNode);
                    // Without this guard, changing the parent would raise AfterCheck for the
                    // parent and cascade its new state back down, overwriting the siblings.
                    IsRecursive = true;

                    if (nC == 1)
                    {
                        if (!ParentNode.Checked)
                        {
                            ParentNode.Checked = true;
                        }
                    }
                    else
                    {
                        if (ParentNode.Checked)
                        {
                            ParentNode.Checked = false;
                        }
                    }
                    IsRecursive = false;
                    ((Category)ParentNode.Tag).Checked = ParentNode.Checked;
                }
            }

            // Only site nodes swap icons; category nodes keep image 0.
            if (e.Node.Parent != null)
            {
                if (TreeTypeFld == LockTreeType.WhiteList)
                {
                    e.Node.ImageIndex = e.Node.SelectedImageIndex = (e.Node.Checked) ? 3 : 4;
                }
                else
                {
                    e.Node.ImageIndex = e.Node.SelectedImageIndex = (e.Node.Checked) ? 2 : 1;
                }
            }

            if (e.Node.Parent == null)//category
            {
                Category cat = (Category)e.Node.Tag;
                cat.Checked = e.Node.Checked;
            }
            else//Site
            {
                Site s = (Site)e.Node.Tag;
                s.Checked = e.Node.Checked;
            }
            // Raised once per AfterCheck, so checking a category with N sites raises it N+1 times.
            TreeDataisChanged();
        }


        /// <summary>
        /// A right-click first selects the node under the pointer, because every menu handler works
        /// on SelectedNode; this also raises AfterSelect.
        /// </summary>
        private void BeldaZoTreeCtrl_MouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                Point point = new Point(e.X, e.Y);
                TreeNode node = GetNodeAt(point);
                if (node != null)
                {
                    this.SelectedNode = node;
                    if (node.Parent == null)
                    {//Category
                        Category cat = (Category)SelectedNode.Tag;
                        // Items 1 and 2 are Edit and Delete, in the designer's order. They are
                        // enabled only in the CallsBlockedList tree and only for categories that
                        // are not default ones.
                        if ((TreeType != LockTreeType.CallsBlockedList) || (cat.IsDefaultCategory(LanguageID)))
                        {
                            categoryContextMenu.Items[1].Enabled = false;
                            categoryContextMenu.Items[2].Enabled = false;
                        }
                        else
                        {
                            categoryContextMenu.Items[1].Enabled = true;
                            categoryContextMenu.Items[2].Enabled = true;
                        }
                        categoryContextMenu.Show(this, point);
                    }
                    else//Site
                    {
                        siteContextMenu.Show(this, point);
                    }
                }
                else
                {
                    // In the empty area, Add Category (item 0) is enabled only in the phone tree;
                    // Check All and Uncheck All stay enabled.
                    bool IsPhoneTree = (TreeType == LockTreeType.CallsBlockedList);
                    EmptyAreacontextMenu.Items[0].Enabled = IsPhoneTree;

                    EmptyAreacontextMenu.Show(this, point);
                }
            }
        }

        /// <summary>
        /// The new category gets its ID from GetNextID, one description in the current LanguageID,
        /// and a checked state. The list is then sorted, TreeDataChanged is raised, and
        /// RefreshTree(false) adds the node and selects it.
        /// </summary>
        private void tsEAAddCategory_Click(object sender, EventArgs e)
        {
            if (beldaZoGlobalObject == null)
            {
                return;
            }

            EditCategory addCatEdit = new EditCategory();
            addCatEdit.Title = "Add Category";
            addCatEdit.LabelName = "Category Name:";
            addCatEdit.EnteredValue = "";
            if (addCatEdit.ShowDialog() == DialogResult.OK)
            {
                Category cat = new Category();
                cat.CategoryID = beldaZoGlobalObject.GetNextID(CategoriesList);

                cat.Description.Add(new Descriptionitem(LanguageID, addCatEdit.EnteredValue));
                cat.Checked = true;

                CategoriesList.Add(cat);

                CategoriesList.Sort(new Comparison<Category>(CompareCategories));
                TreeDataisChanged();

                RefreshTree(false);
            }
        }
        /// <summary>
        /// Only acts when a root node is selected. The new text replaces the description for
        /// LanguageID, the list is re-sorted, and the tree is merged again.
        /// </summary>
        private void tsEditCat_Click(object sender, EventArgs e)
        {
            if (beldaZoGlobalObject == null)
            {
                return;
            }

            TreeNode selectedNode = SelectedNode;

            if ((selectedNode != null) && (selectedNode.Parent==null))
            {
                Category cat = (Category)(selectedNode.Tag);
                EditCategory editCat = new EditCategory();
                editCat.Title = "Edit Category";
                editCat.LabelName="Category Name:";
                int index = cat.GetIndexByLanguage(LanguageID);

                // If the category has no text in this language, an empty entry is added first so
                // that index is valid. The entry is added before the dialog opens, so it stays on
                // the category even if the dialog is cancelled.
                if (index < 0)
                {
                    Descriptionitem item = new Descriptionitem(LanguageID, "");
                    cat.Description.Add(item);
                    index = cat.Description.Count - 1;
                }
                editCat.EnteredValue = cat.Description[index].ItemText;
                if (editCat.ShowDialog() == DialogResult.OK)
                {
                    cat.Description[index].ItemText = editCat.EnteredValue;
                    CategoriesList.Sort(new Comparison<Category>(CompareCategories));
                    TreeDataisChanged();
                    RefreshTree(false);                    
                }
            }
        }
        /// <summary>
        /// Removes the selected category, with its sites, from the list at once, without a
        /// confirmation. RefreshTree then removes the stale root node by its key.
        /// </summary>
        private void tsDeleteCat_Click(object sender, EventArgs e)
        {
            if (beldaZoGlobalObject == null)
            {
                return;
            }

            TreeNode selectedNode = SelectedNode;

            if ((selectedNode != null)&&(selectedNode.Parent==null))
            {
                Category cat = (Category)(selectedNode.Tag);
                CategoriesList.Remove(cat);
                TreeDataisChanged();
                RefreshTree(false);                
            }
        }
        /// <summary>
        /// Needs a selected category; the new site goes into that category with an ID from
        /// GetNextSiteID and a checked state. RefreshTree(false) then selects the new node.
        /// </summary>
        private void tsAddSite_Click(object sender, EventArgs e)
        {
            if (beldaZoGlobalObject == null)
            {
                return;
            }

            TreeNode selectedNode = SelectedNode;
            if ((selectedNode == null) || (selectedNode.Parent != null))
            {
                return;//Only Category node
            }
            Category cat = (Category)(selectedNode.Tag);            
            EditCategory editCat = new EditCategory();

            if (TreeType == LockTreeType.ProgramsList)
            {
                editCat.Title = "Add Program";
                editCat.LabelName = "Program Name:";
            }
            else
            {
                editCat.Title = "Add Site";
                editCat.LabelName = "Site URL or Name:";
            }

            editCat.EnteredValue = "";
            if (editCat.ShowDialog() == DialogResult.OK)
            {
                Site site = new Site();
                site.SiteID = cat.GetNextSiteID();
                site.Description.Add(new Descriptionitem(LanguageID, editCat.EnteredValue));
                site.Checked = true;
                cat.Sites.Add(site);
                
                TreeDataisChanged();
                RefreshTree(false);
            }
        }
        /// <summary>
        /// Needs a selected site node. The dialog title depends on TreeType, and, as for
        /// categories, a missing entry for LanguageID is added before the dialog opens.
        /// </summary>
        private void tsEditSite_Click(object sender, EventArgs e)
        {
            if (beldaZoGlobalObject == null)
            {
                return;
            }

            TreeNode selectedNode = SelectedNode;
            if ((selectedNode == null) || (selectedNode.Parent == null))
            {
                return;//Only Site node
            }
            Site site = (Site)(selectedNode.Tag);
            EditCategory editCat = new EditCategory();

            if (TreeType == LockTreeType.ProgramsList)
            {
                editCat.Title = "Edit Program";
                editCat.LabelName = "Program Name:";
            }
            else if (TreeType == LockTreeType.CallsBlockedList)
            {
                editCat.Title = "Edit Number";
                editCat.LabelName = "Phone Number:";
            }
            else
            {
                editCat.Title = "Edit Site";
                editCat.LabelName = "Site URL or Name:";
            }
            
            int index = site.GetIndexByLanguage(LanguageID);

            if (index < 0)
            {
                Descriptionitem item = new Descriptionitem(LanguageID, "");
                site.Description.Add(item);
                index = site.Description.Count - 1;
            }
            editCat.EnteredValue = site.Description[index].ItemText;
            if (editCat.ShowDialog() == DialogResult.OK)
            {
                site.Description[index].ItemText = editCat.EnteredValue;
                TreeDataisChanged();
                RefreshTree(false);
            }
        }
        /// <summary>
        /// The owning category is read from the parent node's Tag, and the site is removed from
        /// that category's Sites list.
        /// </summary>
        private void tsDeleteSite_Click(object sender, EventArgs e)
        {
            if (beldaZoGlobalObject == null)
            {
                return;
            }

            TreeNode selectedNode = SelectedNode;
            if ((selectedNode == null) || (selectedNode.Parent == null))
            {
                return;//Only Site node
            }
            Site site = (Site)(selectedNode.Tag);
            Category cat = (Category)selectedNode.Parent.Tag;
            cat.Sites.Remove(site);
            TreeDataisChanged();
            RefreshTree(false);
        }
        /// <summary>
        /// Does nothing when no handler is attached to TreeDataChanged.
        /// </summary>
        private void TreeDataisChanged()
        {
            if (TreeDataChanged != null)
            {
                TreeDataChanged();
            }
        }
        /// <summary>
        /// Sets only the root nodes; each assignment raises AfterCheck, which cascades the state to
        /// that category's sites and to the model.
        /// </summary>
        private void tsEACheckAll_Click(object sender, EventArgs e)
        {
            foreach (TreeNode node in this.Nodes)
            {
                node.Checked = true;
            }
        }

        private void tsEAUNCheckAll_Click(object sender, EventArgs e)
        {
            foreach (TreeNode node in this.Nodes)
            {
                node.Checked = false;
            }
        }
        /// <summary>
        /// Orders categories by the text GetText returns for -1, not for LanguageID, using
        /// culture-sensitive string.CompareTo; a null text in cat1 would throw.
        /// </summary>
        private int CompareCategories(Category cat1, Category cat2)
        {
            string name1 = cat1.GetText(-1);
            string name2 = cat2.GetText(-1);

            return name1.CompareTo(name2);
        }

        /// <summary>
        /// Nothing happens unless a TreeNodeChanged handler is attached. Without one,
        /// CurrentCategoryID and CurrentSiteID keep their old values. Otherwise the node's check
        /// state is copied into its model object, and the IDs are set, with CurrentSiteID set to -1
        /// for a category.
        /// </summary>
        private void BeldaZoTreeCtrl_AfterSelect(object sender, TreeViewEventArgs e)
        {
            if (TreeNodeChanged != null)
            {
                if (e.Node.Parent == null)//Category node
                {
                    Category cat = (Category)e.Node.Tag;
                    cat.Checked = e.Node.Checked;
                    CurrentCategoryID = cat.CategoryID;
                    CurrentSiteID = -1;
                }
                else//Site node
                {
                    Site s = (Site)e.Node.Tag;
                    s.Checked = e.Node.Checked;
                    CurrentSiteID = s.SiteID;
                    Category parent = (Category)e.Node.Parent.Tag;                                        
                    CurrentCategoryID = parent.CategoryID;
                }
                TreeNodeChanged();
            }
        }        
        
        private void EmptyAreacontextMenu_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
        }        
    }
}
