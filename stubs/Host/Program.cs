// Placeholder entry point; replaced by the Host issue's work.
namespace Host
{
    static class Program
    {
        static int Main(string[] args) { return 0; }
    }
}
