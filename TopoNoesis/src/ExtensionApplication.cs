using ZwSoft.ZwCAD.Runtime;

namespace TopoNoesis
{
    /// <summary>
    /// Started by the host when it loads the plug-in. The one clsObvaTec created here wires its save
    /// handlers, so S-IMAGE layers are frozen in saved drawings before any command has run.
    /// </summary>
    public class ExtensionApplication : IExtensionApplication
    {
        ObvaTec.clsObvaTec saveHandlers;

        public void Initialize()
        {
            saveHandlers = new ObvaTec.clsObvaTec();
        }

        public void Terminate()
        {
        }
    }
}
