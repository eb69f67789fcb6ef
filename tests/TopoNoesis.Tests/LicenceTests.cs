// The licence path through TopoNoesis.Commands: Basic or Pro from out/bin/AppVersion, and the refusing licence.
using System;
using System.IO;
using TopoNoesis;
using Xunit;

public class LicenceTests : IDisposable
{
    static readonly string appVersion = Path.Combine(Path.GetDirectoryName(typeof(Commands).Assembly.Location), "AppVersion");
    readonly StringWriter output = new StringWriter();
    readonly TextWriter stdout = Console.Out;

    public LicenceTests()
    {
        Cad.NewDrawing();
        Console.SetOut(output);
    }

    public void Dispose()
    {
        Console.SetOut(stdout);
        File.Delete(appVersion);
    }

    static void SetVersion(bool pro)
    {
        if (pro) File.WriteAllText(appVersion, "");
        else File.Delete(appVersion);
    }

    // The version's application id is the one the licence is asked about.
    [Theory]
    [InlineData(false, "202412")]
    [InlineData(true, "202422")]
    public void ShowLicense_ShowsTheVersionsLicenceInformation(bool pro, string appId)
    {
        SetVersion(pro);
        Cad.Answer();
        new Commands().ShowLicense();
        Assert.Contains(appId, Cad.Message);
    }

    // On Basic a Pro command stops before the licence; on Pro it ends at the refusing licence. Neither reads input.
    [Theory]
    [InlineData(false, "Command available on Pro version")]
    [InlineData(true, "202422")]
    public void ProCommand_StopsAtTheVersionOrTheLicence(bool pro, string message)
    {
        SetVersion(pro);
        Cad.Input("ALL");
        new Commands().SamplePoints();
        Assert.Contains(message, output.ToString());
        Assert.Equal("ALL", Console.In.ReadLine());
    }
}
