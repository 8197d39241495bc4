/*
 * Base for unit types, each supplying an integer code.
 */
namespace ALDEVIA.Units {
    internal abstract class Unit {
        public abstract int code { get; }
    }
}
