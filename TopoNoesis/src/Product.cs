/*
 * The editions that select which locker the license checks build.
 */
namespace TopoNoesis
{
    public enum Product
    {
        TopoNoesis,
        TopoNoesisPro

    }


}
