/*
 * Carries one input line from the converter's argument factory to its worker: line number, raw
 * text, naming option and global point index, fixed at construction and read back through accessor
 * methods with no setters.
 */
namespace RallaZo
{
    class ProcessDataElementArgsBase
    {
        private int _LineIndex;

        private string _ElementString;

        private int _NameOption;

        private int _GlobalIndex;
        public ProcessDataElementArgsBase( int LineIndex, string ElementString,int NameOption, int GlobalIndex)
        {
            _NameOption = NameOption;
            _ElementString = ElementString;
            _LineIndex = LineIndex;
            _GlobalIndex = GlobalIndex;
        }

        public int LineIndex()
        {
            return _LineIndex;
        }
        public string ElementString()
        {
            return _ElementString;
        }
        public int NameOption()
        {
            return _NameOption;
        }

        public int GlobalIndex()
        {
            return _GlobalIndex;
        }
    }
}
