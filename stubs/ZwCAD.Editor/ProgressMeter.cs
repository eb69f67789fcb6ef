// Part of the stand-in for ZwCAD: the host's status-bar meter, which shows nothing here.
namespace ZwSoft.ZwCAD.Runtime
{
    public class ProgressMeter
    {
        public void Start(string message) { }
        public void SetLimit(int max) { }
        public void MeterProgress() { }
        public void Stop() { }
    }
}
