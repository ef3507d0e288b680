namespace FenveTix
{
	/// <summary>
	/// The values of the p switch, and the radio button order of the compose dialog.
	/// </summary>
	public enum ProcessPriority
	{
		Low = 0,
		Standard = 1,
		BelowHigh = 2,
		High = 3
	}
}
