// Namespaces that the program's sources import and whose members they no longer use.
namespace ZalriVo.EnumHelper
{
}

namespace QuickModbus.ModbusRtu
{
}

namespace BriteTra.ViewModel.Commands
{
}
