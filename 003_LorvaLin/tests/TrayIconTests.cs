using Xunit;

public class TrayIconTests
{
    [Fact]
    public void AnAlertRightAfterTheIconIsMadeShowsOnIt()
    {
        using (var tray = new TrayIcon())
            tray.alert("Update available");
    }
}
