namespace BeldaZoTree
{
    partial class BeldaZoTreeCtrl
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BeldaZoTreeCtrl));
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.EmptyAreacontextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsEAAddCategory = new System.Windows.Forms.ToolStripMenuItem();
            this.tsEACheckAll = new System.Windows.Forms.ToolStripMenuItem();
            this.tsEAUNCheckAll = new System.Windows.Forms.ToolStripMenuItem();
            this.categoryContextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsAddSite = new System.Windows.Forms.ToolStripMenuItem();
            this.tsEditCat = new System.Windows.Forms.ToolStripMenuItem();
            this.tsDeleteCat = new System.Windows.Forms.ToolStripMenuItem();
            this.siteContextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsEditSite = new System.Windows.Forms.ToolStripMenuItem();
            this.tsDeleteSite = new System.Windows.Forms.ToolStripMenuItem();
            this.imageList2 = new System.Windows.Forms.ImageList(this.components);
            this.EmptyAreacontextMenu.SuspendLayout();
            this.categoryContextMenu.SuspendLayout();
            this.siteContextMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "group.png");
            this.imageList1.Images.SetKeyName(1, "open.png");
            this.imageList1.Images.SetKeyName(2, "block.png");
            this.imageList1.Images.SetKeyName(3, "site.png");
            // 
            // EmptyAreacontextMenu
            // 
            this.EmptyAreacontextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsEAAddCategory,
            this.tsEACheckAll,
            this.tsEAUNCheckAll});
            this.EmptyAreacontextMenu.Name = "EmptyAreacontextMenu";
            this.EmptyAreacontextMenu.Size = new System.Drawing.Size(148, 92);
            // 
            // tsEAAddCategory
            // 
            this.tsEAAddCategory.Image = global::BeldaZoTree.Properties.Resources.cat_add;
            this.tsEAAddCategory.Name = "tsEAAddCategory";
            this.tsEAAddCategory.Size = new System.Drawing.Size(147, 22);
            this.tsEAAddCategory.Text = resources.GetString("tsEAAddCategoryText");
            this.tsEAAddCategory.Click += new System.EventHandler(this.tsEAAddCategory_Click);
            // 
            // tsEACheckAll
            // 
            this.tsEACheckAll.Image = global::BeldaZoTree.Properties.Resources.checkbox_yes;
            this.tsEACheckAll.Name = "tsEACheckAll";
            this.tsEACheckAll.Size = new System.Drawing.Size(147, 22);
            this.tsEACheckAll.Text = resources.GetString("tsEACheckAllText");
            this.tsEACheckAll.Click += new System.EventHandler(this.tsEACheckAll_Click);
            // 
            // tsEAUNCheckAll
            // 
            this.tsEAUNCheckAll.Image = global::BeldaZoTree.Properties.Resources.checkbox_no;
            this.tsEAUNCheckAll.Name = "tsEAUNCheckAll";
            this.tsEAUNCheckAll.Size = new System.Drawing.Size(147, 22);
            this.tsEAUNCheckAll.Text = resources.GetString("tsEAUNCheckAllText");
            this.tsEAUNCheckAll.Click += new System.EventHandler(this.tsEAUNCheckAll_Click);

            // 
            // categoryContextMenu
            // 
            this.categoryContextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsAddSite,
            this.tsEditCat,
            this.tsDeleteCat});
            this.categoryContextMenu.Name = "EmptyAreacontextMenu";
            this.categoryContextMenu.Size = new System.Drawing.Size(119, 70);
            // 
            // tsAddSite
            // 
            this.tsAddSite.Image = global::BeldaZoTree.Properties.Resources.add;
            this.tsAddSite.Name = "tsAddSite";
            this.tsAddSite.Size = new System.Drawing.Size(118, 22);
            this.tsAddSite.Text = resources.GetString("tsAddSiteText");
            this.tsAddSite.Click += new System.EventHandler(this.tsAddSite_Click);
            // 
            // tsEditCat
            // 
            this.tsEditCat.Image = global::BeldaZoTree.Properties.Resources.edit;
            this.tsEditCat.Name = "tsEditCat";
            this.tsEditCat.Size = new System.Drawing.Size(118, 22);
            this.tsEditCat.Text = resources.GetString("tsEditCatText");
            this.tsEditCat.Click += new System.EventHandler(this.tsEditCat_Click);
            // 
            // tsDeleteCat
            // 
            this.tsDeleteCat.Image = global::BeldaZoTree.Properties.Resources.delete1;
            this.tsDeleteCat.Name = "tsDeleteCat";
            this.tsDeleteCat.Size = new System.Drawing.Size(118, 22);
            this.tsDeleteCat.Text = resources.GetString("tsDeleteCatText");
            this.tsDeleteCat.Click += new System.EventHandler(this.tsDeleteCat_Click);
            // 
            // siteContextMenu
            // 
            this.siteContextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsEditSite,
            this.tsDeleteSite});
            this.siteContextMenu.Name = "EmptyAreacontextMenu";
            this.siteContextMenu.Size = new System.Drawing.Size(118, 48);
            // 
            // tsEditSite
            // 
            this.tsEditSite.Image = global::BeldaZoTree.Properties.Resources.edit;
            this.tsEditSite.Name = "tsEditSite";
            this.tsEditSite.Size = new System.Drawing.Size(117, 22);
            this.tsEditSite.Text = resources.GetString("tsEditSiteText");
            this.tsEditSite.Click += new System.EventHandler(this.tsEditSite_Click);
            // 
            // tsDeleteSite
            // 
            this.tsDeleteSite.Image = global::BeldaZoTree.Properties.Resources.delete;
            this.tsDeleteSite.Name = "tsDeleteSite";
            this.tsDeleteSite.Size = new System.Drawing.Size(117, 22);
            this.tsDeleteSite.Text = resources.GetString("tsDeleteSiteText");
            this.tsDeleteSite.Click += new System.EventHandler(this.tsDeleteSite_Click);
            // 
            // imageList2
            // 
            this.imageList2.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList2.ImageStream")));
            this.imageList2.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList2.Images.SetKeyName(0, "cat.png");
            this.imageList2.Images.SetKeyName(1, "Symbol Check 2.png");
            this.imageList2.Images.SetKeyName(2, "Close.png");
            this.imageList2.Images.SetKeyName(3, "ThumbsUp.png");
            this.imageList2.Images.SetKeyName(4, "Globe.png");
            // 
            // BeldaZoTreeCtrl
            // 
            this.CheckBoxes = true;
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ImageIndex = 0;
            this.ImageList = this.imageList2;
            this.LineColor = System.Drawing.Color.Black;
            this.SelectedImageIndex = 0;
            this.AfterCheck += new System.Windows.Forms.TreeViewEventHandler(this.BeldaZoTree_AfterCheck);
            this.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.BeldaZoTreeCtrl_AfterSelect);
            this.MouseUp += new System.Windows.Forms.MouseEventHandler(this.BeldaZoTreeCtrl_MouseUp);
            this.EmptyAreacontextMenu.ResumeLayout(false);
            this.categoryContextMenu.ResumeLayout(false);
            this.siteContextMenu.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        public delegate_TreeNodeChanged TreeNodeChanged;
        public delegate_TreeDataChanged TreeDataChanged;
        
        private System.Windows.Forms.ImageList imageList1;
        private System.Windows.Forms.ContextMenuStrip EmptyAreacontextMenu;
        private System.Windows.Forms.ToolStripMenuItem tsEAAddCategory;
        private System.Windows.Forms.ToolStripMenuItem tsEACheckAll;
        private System.Windows.Forms.ToolStripMenuItem tsEAUNCheckAll;
        private System.Windows.Forms.ContextMenuStrip categoryContextMenu;
        private System.Windows.Forms.ToolStripMenuItem tsAddSite;
        private System.Windows.Forms.ToolStripMenuItem tsEditCat;
        private System.Windows.Forms.ToolStripMenuItem tsDeleteCat;
        private System.Windows.Forms.ContextMenuStrip siteContextMenu;
        private System.Windows.Forms.ToolStripMenuItem tsEditSite;
        private System.Windows.Forms.ToolStripMenuItem tsDeleteSite;
        private System.Windows.Forms.ImageList imageList2;
    }
}
