/*
 * Abstract base for the device factories: it keeps the communication interface given at
 * construction and exposes it, and each subclass decides how to build its array of profile
 * calibration models.
 */
namespace ALDEVIA.Devices
{
   using ALDEVIA.DeviceCommunication;
   using ALDEVIA.LookUpTables;

   internal abstract class DeviceFactory
   {
      /// <summary>
      /// Protected so that subclasses can pass the same interface into the models and implementers
      /// they create; only the constructor sets it.
      /// </summary>
      protected DeviceCommunicationInterface dci { get; private set; }

      internal DeviceFactory(DeviceCommunicationInterface dci)
      {
         this.dci = dci;
      }

      public DeviceCommunicationInterface GetDeviceCommunicationInterface()
      {
         return dci;
      }

      public abstract ProfileCalibrationModel[] CreateProfileCalibrationModels();
   }
}
