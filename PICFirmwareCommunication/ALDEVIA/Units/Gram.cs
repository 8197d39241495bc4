/*
 * Gram reports unit code 1 through the abstract code property.
 */
namespace ALDEVIA.Units {
    internal class Gram : Unit {
        public override int code { get; } = 1;
    }
}
