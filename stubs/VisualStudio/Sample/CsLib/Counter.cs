// A small class of the sample solution that the host stand-in opens.
namespace CsLib
{
    public interface ICounter
    {
        int Next();
    }

    public class Counter : ICounter
    {
        private int _value;

        public int Next()
        {
            return ++_value;
        }
    }
}
