namespace WeldeMex.Aceit.AceEngine
{
    /// <summary>One open estimate file and the engine state around it.</summary>
    public partial class Session
    {
        public enum EngineStatus { Idle, Busy }

        public enum ImportFormatEnum { AES, AEI, INPUTSXML }

        public enum FileModeEnum { Normal, Primavera }

        /// <summary>How every session of this process reads and writes its files.</summary>
        public static FileModeEnum FileMode { get; set; }
    }
}
