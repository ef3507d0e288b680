namespace Velnelia.Backup
{
	/// <summary>
	/// UpdatedFilesOnly is the first value, so it is the default for a new or cleared pattern.
	/// </summary>
	public enum RewriteMode
	{
		/// <summary>
		/// 更新されたファイルのみ転送
		/// </summary>
		UpdatedFilesOnly,
		
		/// <summary>
		/// 全て上書き
		/// </summary>
		All ,
		
		/// <summary>
		/// 送り先に無いファイルだけ
		/// </summary>
		UnExistedFilesOnly
	}
}
