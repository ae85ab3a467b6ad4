/*
 * Builds in-memory sample Product data without a database. GetProducts creates two products with
 * slave addresses 0x01 and 0x02, and GetProductsFilteredWithLinq narrows that list to products
 * whose HasError is false.
 */
using ZalriVo;
using ZalriVo.Soldering;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Collections.ObjectModel;

namespace QuickStore
{
    public class TestStoreDb
    {
        public ICollection<Product> GetProducts()
        {
            // A new collection is built on each call, so separate callers do not share the same
            // list.
            ObservableCollection<Product> testData = new ObservableCollection<Product>();

            //add category (range)
            Category category = new Category() { CategoryId=1, CategoryName= "Soldering"};

            //add product (range)
            Product p1 = new Product
            {
                ProductId = 1,
                SlaveAddress = 0x01,
                Description = "产线1第1台",
                IsConnectStatus = false,
                HasError = false,
            };
            Product p2 = new Product
            {
                ProductId = 2,
                SlaveAddress = 0x02,
                Description = "产线1第2台",
                IsConnectStatus = false,
                HasError = false,
            };

            testData.Add(p1);
            testData.Add(p2);

            return testData;
        }

        public ICollection<Product> GetProductsFilteredWithLinq()
        {
            ICollection<Product> allProducts = GetProducts();
            // Both sample products have HasError false, so with GetProducts as it stands the
            // filter keeps both and two products are returned.
            IEnumerable<Product> filteredProducts = allProducts.Where(product => product.HasError == false);

            return new ObservableCollection<Product>(filteredProducts.ToList());
        }
    }
}
