namespace DalviLia
{
    /// <summary>
    /// コマンドを表します。
    /// </summary>
    public interface ICommand
    {
        /// <summary>
        /// コマンドを実行します。
        /// </summary>
        void Execute();
    }
}
