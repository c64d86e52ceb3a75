// Namespaces that files of this project import (GlobalVar.cs, MtsFileConverter.cs) without using a type of them.
namespace TaldaTroBase { }
namespace SymeZo.LandXML.Base.Interfaces { }
