// Placeholder entry point; replaced by the GdalExternal issue's work.
namespace GdalExternal
{
    static class Program
    {
        static int Main(string[] args) { return 0; }
    }
}
