/*
 * Current input per profile as a string; setter takes value first.
 */
namespace ALDEVIA.Devices {
    internal interface ICurrentInputCharacteristicImplementer {
        string GetProfileXCurrentInput(int profileNumber);
        void SetProfileXCurrentInput(string value, int profileNumber);
    }
}
