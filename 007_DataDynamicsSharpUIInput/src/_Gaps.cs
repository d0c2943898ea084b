namespace DataDynamics.SharpUI.Input {
 using DataDynamics.Shared;

 internal class CalendarLayout {} class MaskEditState {} class eh {}
 class BarCodeEngine {}
}
namespace DataDynamics.Shared.PropertyGridInternals { class X {} }
namespace Barcode { class Options { internal class ExtendedOptions { internal enum PatternStyle { Standard, Truncated } } } }
