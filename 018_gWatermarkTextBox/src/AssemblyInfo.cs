using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

// La información general de un ensamblado se controla mediante el siguiente
// conjunto de atributos. Cambie estos atributos para modificar la información
// asociada con un ensamblado.

[assembly: System.CLSCompliant(true)]

// El siguiente GUID sirve como id. de typelib si este proyecto se muestra a COM
[assembly: Guid("02dd5ac8-8c36-41bf-83a2-7d0db9a1c575")]

// La información de versión de un ensamblado consta de los cuatro valores siguientes:
//
//      Versión principal
//      Versión secundaria 
//      Número de versión de compilación
//      Revisión
//
// Puede especificar todos los valores o dejar los valores de
// revisión y compilación predeterminados mediante el carácter '*':

[assembly: AssemblyVersion("9.3.4.0")]
[assembly: AssemblyFileVersion("9.3.4.0")]
