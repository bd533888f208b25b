namespace TalbeNia.Shared
{
    /// <summary>
    /// 백업 정보 클래스입니다.
    /// </summary>
    public class BackupInfo
    {
        /// <summary>
        /// 모델명입니다.
        /// </summary>
        private string _modelName;

        /// <summary>
        /// 모델명을 받거나 설정합니다.
        /// </summary>
        public string ModelName
        {
            get { return _modelName; }
            set { _modelName = value; }
        }

        /// <summary>
        /// 모델 키입니다.
        /// </summary>
        private string _modelKey;

        /// <summary>
        /// 모델 키를 받거나 설정합니다.
        /// </summary>
        public string ModelKey
        {
            get { return _modelKey; }
            set { _modelKey = value; }
        }

        /// <summary>
        /// 버전 정보입니다.
        /// </summary>
        private string _version;

        /// <summary>
        /// 버전 정보를 받거나 설정합니다.
        /// </summary>
        public string Version
        {
            get { return _version; }
            set { _version = value; }
        }

        /// <summary>
        /// 백업일 디렉토리입니다.
        /// </summary>
        private string _backupDirectory;

        /// <summary>
        /// 백업일 디렉토리를 받거나 설정합니다.
        /// </summary>
        public string BackupDirectory
        {
            get { return _backupDirectory; }
            set { _backupDirectory = value; }
        }

        /// <summary>
        /// Backup 정보 생성자입니다.
        /// </summary>
        public BackupInfo()
        {
            // ModelKey is not set and stays null.
            _modelName = "";
            _version = "";
            _backupDirectory = "";
        }
    }
}
