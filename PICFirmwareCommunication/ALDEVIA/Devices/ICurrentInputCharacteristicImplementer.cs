namespace ALDEVIA.Devices {
    internal interface ICurrentInputCharacteristicImplementer {
        /// <summary>
        /// Current input is exchanged as a string value.
        /// </summary>
        string GetProfileXCurrentInput(int profieNumber);
        void SetProfileXCurrentInput(string value, int profileNUmber);
    }
}
