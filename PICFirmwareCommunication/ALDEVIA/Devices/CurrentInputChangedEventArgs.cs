/*
 * Carries the number of the channel whose current input changed.
 */
namespace ALDEVIA.Devices
{
   public class CurrentInputChangedEventArgs
   {
      public int ChannelNumber
      {
         get;
         set;
      }
   }
}
