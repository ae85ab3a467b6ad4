/*
 * Holds one device's identity, bus address and connection state as a model a view can bind to.
 * Each notifying setter stores the value and raises PropertyChanged with the property's name,
 * whether or not the value changed. ProductImagePath and DateAdded raise nothing. The class
 * implements INotifyPropertyChanged itself rather than through BindableBase, so it has no equality
 * check before notifying.
 */
using System;
using System.ComponentModel;

namespace ZalriVo.Soldering
{
    [Serializable]
    public class Product : INotifyPropertyChanged
    {
        #region Fields

        private int _productId; // PK, AI
        private string _productName; // Index 1, 名称
        private int _productNumber; // 编号
        private int _categoryId; // 分类 ID
        private string _categoryName; // 分类名称
        private string _description;

        private string _serialNumber; // 序列号
        /// <summary>
        /// This flag is kept apart from SerialNumber, and nothing here ties it to whether
        /// SerialNumber is null or empty.
        /// </summary>
        private bool _hasSerialNumber; // 是否有序列号

        /// <summary>
        /// 发送指令的时候使用
        /// </summary>
        private byte _slaveAddress; // 从站地址

        private bool _isInUse;
        private bool _isConnectStatus;
        /// <summary>
        /// Nothing in this class increments or resets this counter.
        /// </summary>
        private int _connectLostCount;

        private bool _hasError;
        private string _productImagePath;
        /// <summary>
        /// Set at construction to the local date at midnight, with no time part.
        /// </summary>
        private DateTime _dateAdded = DateTime.Today;

        #endregion

        #region Constructor
        public Product() { }
        #endregion

        #region Public Properties
        public int ProductId
        {
            get { return _productId; }
            // Like every notifying setter here, this raises PropertyChanged even when the new
            // value equals the old one, so bound views refresh on each assignment.
            set
            {
                _productId = value;
                OnPropertyChanged("ProductId");
            }
        }

        public string ProductName
        {
            get { return _productName; }
            set
            {
                _productName = value;
                OnPropertyChanged("ProductName");
            }
        }
        public int ProductNumber
        {
            get { return _productNumber; }
            set
            {
                _productNumber = value;
                OnPropertyChanged("ProductNumber");
            }
        }
        public int CategoryId
        {
            get { return _categoryId; }
            set
            {
                _categoryId = value;
                OnPropertyChanged("CategoryId");
            }
        }
        public string CategoryName
        {
            get { return _categoryName; }
            set
            {
                _categoryName = value;
                OnPropertyChanged("CategoryName");
            }
        }
        public string Description
        {
            get { return _description; }
            set
            {
                _description = value;
                OnPropertyChanged("Description");
            }
        }

        public string SerialNumber
        {
            get { return _serialNumber; }
            set
            {
                _serialNumber = value;
                OnPropertyChanged("SerialNumber");
            }
        }
        public bool HasSerialNumber
        {
            get { return _hasSerialNumber; }
            set
            {
                _hasSerialNumber = value;
                OnPropertyChanged("HasSerialNumber");
            }
        }

        /// <summary>
        /// A byte, so addresses run from 0 to 255; ToString shows the value in decimal.
        /// </summary>
        public byte SlaveAddress
        {
            get { return _slaveAddress; }
            set
            {
                _slaveAddress = value;
                OnPropertyChanged("SlaveAddress");
            }
        }

        public bool IsInUse
        {
            get { return _isInUse; }
            set
            {
                _isInUse = value;
                OnPropertyChanged("IsInUse");
            }
        }

        public bool IsConnectStatus
        {
            get { return _isConnectStatus; }
            set
            {
                _isConnectStatus = value;
                OnPropertyChanged("IsConnectStatus");
            }
        }

        public int ConnectLostCount
        {
            get { return _connectLostCount; }
            set
            {
                _connectLostCount = value;
                OnPropertyChanged("ConnectLostCount");
            }
        }

        public bool HasError
        {
            get { return _hasError; }
            set
            {
                _hasError = value;
                OnPropertyChanged("HasError");
            }
        }

        public string ProductImagePath
        {
            get { return _productImagePath; }
            // Stores the value without raising PropertyChanged, so a bound view is not told of
            // changes made after binding.
            set
            {
                _productImagePath = value;
            }
        }

        public DateTime DateAdded
        {
            get { return _dateAdded; }
            // Also silent: no PropertyChanged is raised here.
            set
            {
                _dateAdded = value;
            }
        }

        #endregion

        #region Overriden Methods
        public override string ToString()
        {
            // A null ProductName concatenates as empty. For ProductName "Iron" and SlaveAddress 5
            // the result is "Iron: 地址5".
            return this.ProductName + ": 地址" + this.SlaveAddress;
        }
        #endregion

        #region INotifyPropertyChanged
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Public, so outside code can raise a notification for any name. The literal names the
        /// setters pass must match the property names for bindings to update.
        /// </summary>
        public void OnPropertyChanged(string propertyName)
        {
            // With no subscribers the event is null and nothing is raised.
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        #endregion
    }
}
