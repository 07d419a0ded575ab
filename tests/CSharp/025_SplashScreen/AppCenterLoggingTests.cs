/*
 * Checks that AddAppCenterLogEntry shortens the event name and its property keys and values before
 * passing them to Analytics. It then reads the event back from Analytics.TrackedEvents and checks
 * how blank keys and null values were handled.
 */
using System.Collections.Generic;
using System.Linq;
using Microsoft.AppCenter.Analytics;
using SplashScreen;
using Xunit;

public class AppCenterLoggingTests
{
    [Fact]
    public void TrimsNameTo256AndKeysAndValuesTo125BeforeTracking()
    {
        string name = new string('n', 300), longKey = new string('k', 130);
        // One key and value are too long, one key is only whitespace, and one value is null.
        var properties = new Dictionary<string, string> { { longKey, new string('v', 200) }, { " ", "blank key" }, { "Empty", null } };

        AppCenterLogging.AddAppCenterLogEntry(name, properties);

        // Last with the "nnn" prefix picks this test's event, even if other events were tracked
        // before it.
        var tracked = Analytics.TrackedEvents.Last(e => e.Key.StartsWith("nnn"));
        Assert.Equal(new string('n', 256), tracked.Key);
        // Only two entries are left, so the whitespace key was dropped.
        Assert.Equal(2, tracked.Value.Count);
        Assert.Equal(new string('v', 125), tracked.Value[new string('k', 125)]);
        // A null value is sent as an empty string.
        Assert.Equal("", tracked.Value["Empty"]);
    }
}
