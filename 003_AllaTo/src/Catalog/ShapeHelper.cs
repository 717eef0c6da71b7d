/*
 * Looks up a Tekla catalog profile by name by opening a catalog handler, checking its connection
 * and walking the shape enumerator.
 */
using Tekla.Structures.Catalogs;

namespace AllaTo.Catalog
{
    public static class ShapeHelper
    {
        public static ShapeItem GetShapeItem(string shapeName)
        {
            ShapeItem shapeItem = null;
            CatalogHandler catalogHandler = new CatalogHandler();
            if (catalogHandler.GetConnectionStatus())
            {
                ShapeItemEnumerator shapes = catalogHandler.GetShapeItems();
                // This is a linear scan with an exact, case-sensitive match. The first hit wins,
                // and null comes back when nothing matches or the catalog is not connected.
                while (shapes.MoveNext())
                {
                    ShapeItem item = shapes.Current;
                    if (item.Name == shapeName)
                    {
                        shapeItem = item;
                        break;
                    }
                }
            }
            return shapeItem;
        }
    }
}
