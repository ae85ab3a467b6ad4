/*
 * Bindable category that owns an observable list of products; each setter raises PropertyChanged
 * with an event args object built in place.
 */
namespace ZalriVo.Soldering
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
    using System.ComponentModel;
    using System.Collections.ObjectModel;

    [Serializable]
    public class Category : INotifyPropertyChanged
    {
        private int _categoryId;
        private string _categoryName;
        private ObservableCollection<Product> _products;

        /// <summary>
        /// Products starts as an empty collection so seeding can Add to it at once. MainWindow adds
        /// 99 SolderingTs entries, which EF saves along with the category when the category is
        /// added to a context.
        /// </summary>
        public Category()
        {
            Products = new ObservableCollection<Product>();
        }

        public int CategoryId
        {
            get { return _categoryId; }
            set { _categoryId = value; OnPropertyChanged(new PropertyChangedEventArgs("CategoryId")); }
        }
        public string CategoryName
        {
            get { return _categoryName; }
            set { _categoryName = value; OnPropertyChanged(new PropertyChangedEventArgs("CategoryName")); }
        }
        public ObservableCollection<Product> Products
        {
            get { return _products; }
            // Assigning a new collection replaces the whole list and notifies. Adds and removes of
            // items are reported only by the ObservableCollection itself.
            set { _products = value; OnPropertyChanged(new PropertyChangedEventArgs("Products")); }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public void OnPropertyChanged(PropertyChangedEventArgs e)
        {
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, e);
            }
        }
    }
}
