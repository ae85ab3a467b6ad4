/*
 * Holds serial-port connection settings (port name, baud rate and timeout) in
 * Properties.Settings.Default, reading each one on get and saving it on every set.
 */
namespace QuickStore.GlobalSettings
{
    public class QuickGlobalSettingSerialPort
    {
        public string PortName
        {
            get { return Properties.Settings.Default.PortName; }
            set
            {
                Properties.Settings.Default.PortName = value;
                Properties.Settings.Default.Save();
            }
        }

        public int BaudRate
        {
            // BaudRate is backed by the setting named PortBaudRate, and no range or supported-rate
            // check happens before it is saved.
            get { return Properties.Settings.Default.PortBaudRate; }
            set
            {
                Properties.Settings.Default.PortBaudRate = value;
                Properties.Settings.Default.Save();
            }
        }

        public int Timeout
        {
            get { return Properties.Settings.Default.Timeout; }
            set
            {
                Properties.Settings.Default.Timeout = value;
                Properties.Settings.Default.Save();
            }
        }

    }
}
