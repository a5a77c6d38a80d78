''' <summary>A small solution on disk, and the macro run on it as the start runs it.</summary>
Public Module Sample
    ''' <summary>
    ''' Every test writes into this one temp folder. WriteSolution overwrites the files each time it
    ''' runs.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "RationalCat.Tests")

    ''' <summary>
    ''' Each entry exercises one case. bin is skipped, AssemblyInfo sits under Properties, and
    ''' Form1.Designer.cs and Form1.resx nest under Form1.cs. Models holds one class, Billing holds
    ''' two, and Invoice starts with a using directive. The .csproj files are empty because only
    ''' their paths matter.
    ''' </summary>
    Private ReadOnly Files As New Dictionary(Of String, String) From {
        {"Shop/Shop.csproj", ""},
        {"Shop/bin/Shop.dll", ""},
        {"Shop/Properties/AssemblyInfo.cs", "namespace Shop { class Info { void Stamp() { } } }"},
        {"Shop/Customer.cs", "namespace Shop
{
    public class Customer
    {
        // Finds a ""customer""
        // by id
        public Customer Find(int id, string name) { return null; }
        public void Delete(int id) { }
        internal void Save() { }
        protected void Load() { }
        private PublicKey GetPublicKey() { return null; }
        public string Name { get; set; }
    }
}"},
        {"Shop/Models/Order.cs", "namespace Shop.Models { public class Order { public decimal Total() { return 0; } } }"},
        {"Shop/Billing/Invoice.cs", "using System;
namespace Shop.Billing { public class Invoice { public decimal Charge() { return 0; } } }"},
        {"Shop/Billing/Receipt.cs", "namespace Shop.Billing { public class Receipt { } }"},
        {"Shop/Form1.cs", "namespace Shop { public partial class Form1 { } }"},
        {"Shop/Form1.Designer.cs", "namespace Shop { partial class Form1 { private void InitializeComponent() { } } }"},
        {"Shop/Form1.resx", "<root/>"},
        {"ShopInterface/ShopInterface.csproj", ""},
        {"ShopInterface/Contract.cs", "namespace ShopInterface { public class Contract { public int Count(string filter) { return 0; } } }"}}

    ''' <summary>Writes the solution under the given name and returns the path of its .sln.</summary>
    Public Function WriteSolution(name As String) As String
        For Each file In Files
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Folder, file.Key)))
            IO.File.WriteAllText(Path.Combine(Folder, file.Key), file.Value)
        Next
        Dim sln = Path.Combine(Folder, name & ".sln")
        ' The .sln holds only lines that match PlainSolution's Project(...) pattern. Both project
        ' names are fixed whatever the name argument is, so a "Mall" solution still holds Shop and
        ' ShopInterface.
        IO.File.WriteAllText(sln, "Project(""{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}"") = ""Shop"", ""Shop\Shop.csproj"", ""{1}""" & vbCrLf &
                                  "Project(""{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}"") = ""ShopInterface"", ""ShopInterface\ShopInterface.csproj"", ""{2}""" & vbCrLf)
        Return sln
    End Function

    ''' <summary>Runs CreateCatFile4Rational on the solution, typing the name asked for, and returns the catalogue.</summary>
    Public Function Catalogue(solutionName As String, typedName As String) As String
        Dim sln = WriteSolution(solutionName)
        Environment.CurrentDirectory = Folder
        GenCat.DTE = PlainDTE.Open(sln)
        ' Every dialog the macro shows gets typedName, including the one that asks for the system
        ' name.
        Answering(typedName, AddressOf GenCat.CreateCatFile4Rational)
        ' The macro writes the catalogue to the root of C: under the solution's name, for example
        ' C:\Shop.cat.
        Return IO.File.ReadAllText("C:\" & solutionName & ".cat")
    End Function
End Module
