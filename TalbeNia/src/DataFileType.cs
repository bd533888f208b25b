/*
 * Names the kinds of data file that can be loaded, each kind carrying its file extension. The
 * static properties build a new value on every read, so two kinds are told apart by comparing
 * their extensions with the operators, not by identity.
 */
namespace TalbeNia.Controller
{
    /// <summary>
    /// 로드할 수 있는 파일의 종류.
    /// 확장자를 가진 상수 값들을 static 속성으로 열거한다.
    /// </summary>
    public struct DataFileType
    {
        string _extension;
        static DataFileType _instance;

        DataFileType(string extension)
        {
            _extension = extension;
        }

        public string GetFileExtension()
        {
            return _extension;
        }

        /// <summary>
        /// Equality is ordinal string equality of the extensions, so MasterLayout == MasterLayout
        /// is true even though each read builds a separate value.
        /// </summary>
        public static bool operator ==(DataFileType left, DataFileType right)
        {
            if (left.GetFileExtension() == right.GetFileExtension())
                return true;
            else
                return false;
        }

        public static bool operator !=(DataFileType left, DataFileType right)
        {
            if (left.GetFileExtension() != right.GetFileExtension())
                return true;
            else
                return false;
        }

        #region //FileType
        public static DataFileType MasterLayout
        {
            get { return new DataFileType("mly"); }
        }

        public static DataFileType UserLayout
        {
            get { return new DataFileType("lay"); }
        }

        public static DataFileType TrendLayout
        {
            get { return new DataFileType("trd"); }
        }
        #endregion
    }
}
