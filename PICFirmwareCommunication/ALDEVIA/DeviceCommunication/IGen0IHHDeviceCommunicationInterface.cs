/*
 * Extends the older-generation commands with configuration, sensor setup and step-by-step
 * calibration. The resistance and voltage-input sequences open with an initialize call and close
 * with finalize, while the voltage and current sequences end with an apply call.
 * SetBridgeInput1mVV, SetAnalogCurrentBridge100mVV and SetTemperature take their value as separate
 * high and low bytes.
 */
namespace ALDEVIA.DeviceCommunication {
    internal interface IGen0IHHDeviceCommunicationInterface : IGen0DeviceCommunicationInterface{

        void InitializeConfigutation(int configuration);
        void SensorProfileInitialization();
        void SetSensorIDNumber(int idNumber);
        void SetLoadingPoint(int sensorOutputNumber, int loadingPoint);
        // Resistance shunt calibration
        void InitializeResistance();
        void SetResistance0Ohms();
        void SetResistance10kOhms();
        void FinalizeResistance();
        // VOLTAGE CALIBRATION
        void InitializeAnalogOutput();
        void SetAnalogBridgeInput0mVV();
        void SetAnalogBridgeInput20mVV();
        void SetAnalogBrdigeInput180mVV();
        void SetAnalogVoltageApplyCalibration();
        // CURRENT CALIBRATION
        void SetBridgeInput1mVV(int highByte, int lowByte);
        void SetAnalogBridgeInput200mVV();
        void SetAnalogCurrentBridge100mVV(int highByte, int lowByte);
        void SetAnalogCurrentApplyCalibration();

        void SetVoltageInputInitialize();
        void SetVoltageInput0VDC();
        void SetVoltageInput2VDC();
        void SetVoltageInputFinalize();
        // END CALIBRATION
        void SetTemperature(int highByte, int lowByte);
    }
}
