/*
 * Declares a public class that has no members and no behavior.
 */
namespace BriteTra.Visuals.Modes {
	public class BrowserMode {
	}
}
