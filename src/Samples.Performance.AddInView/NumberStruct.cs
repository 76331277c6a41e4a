/*
 * Wraps one int that can be set only through the constructor, for passing by value.
 */
namespace Samples.Performance
{
    public struct NumberStruct
    {
        private int _value;

        public NumberStruct(int value)
        {
            _value = value;
        }

        public int Value
        {
            get { return _value; }
        }
    }
}
