/*
 * Lifecycle phases numbered zero to five, from Created through Finished, with Paused at three.
 */
namespace App.CreditorDemands
{
	public enum Phase
	{
		Created = 0,
		Started = 1,
		Running = 2,
		Paused = 3,
		Stopped = 4,
		Finished = 5
	}
}
