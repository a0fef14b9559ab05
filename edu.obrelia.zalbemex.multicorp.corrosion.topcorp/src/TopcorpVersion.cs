/*
 * Reads the name and version of the assembly containing this class from its metadata at
 * construction.
 */
using System;
using System.Reflection;

using edu.obrelia.zalbemex.util;

namespace edu.obrelia.zalbemex.multicorp.corrosion
{
    public class TopcorpVersion : AbstractVersion
    {
        public TopcorpVersion() 
        {
            Name = Assembly.GetExecutingAssembly().GetName().Name;
            Version = Assembly.GetExecutingAssembly().GetName().Version;
        }
    }
}
