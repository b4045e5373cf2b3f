using BeldaZoTree;

namespace LorroRen.Common
{
    /// <summary>
    /// Tells the built-in categories, which may be neither edited nor deleted, from the user's own.
    /// The list of built-in names is the tree's (Category.IsDefaultCategory).
    /// </summary>
    public static class DefaultCategories
    {
        public static bool CheckDefaultCategory(string categoryName)
        {
            Category category = new Category();
            category.Description.Add(new Descriptionitem(1, categoryName));
            return category.IsDefaultCategory(1);
        }
    }
}
