// Stand-in for the maker's SydevexCadLoader library: marks a class whose methods carry CommandMethod attributes.
using System;

namespace SydevexCadLoader.Attributes
{
    [AttributeUsage(AttributeTargets.Class)]
    public class CadCommandContainerAttribute : Attribute
    {
    }
}
