// Anfitrión de ejemplo de xBook: hace la parte de la pantalla de documentos de eBook que usan los hooks y llama CommandDispatch por reflexión.
// Uso: xBookHost <hook> [FunctionInParameters] [Campo=Valor …]; Editor=texto y Checked=true van al editor del campo que dispara el hook.
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Threading.Tasks;
using LORVAVEX.PROCNASA;

public class Stamp { public string FileName = ""; }
public class Field { public string FieldName = "Campo", FunctionInParameters = ""; public Stamp Stamp = new Stamp(); }
public class CheckEdit { public bool Checked; public string Text = ""; }

/// <summary>Un campo del encabezado; su editor se llama CheckEdit como el de DevExpress.</summary>
public class CTRL_CheckBox
{
    public Field Field = new Field();
    public CheckEdit Editor = new CheckEdit();
    public object Parent;
    public bool Focused;
    public void Focus() { Focused = true; }
}

/// <summary>El documento: campos del encabezado, su estado habilitado y sus controles.</summary>
public class Document
{
    public Dictionary<string, string> Fields = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
    public Dictionary<string, bool> Enabled = new Dictionary<string, bool>(StringComparer.OrdinalIgnoreCase);
    public Dictionary<string, CTRL_CheckBox> RawFieldsHeader = new Dictionary<string, CTRL_CheckBox>(StringComparer.OrdinalIgnoreCase);
    public object GetFieldValue(string Name) { string Value; return Fields.TryGetValue(Name, out Value) ? Value : ""; }
    public void WriteinHeaderField(string Name, ref string Value) { Fields[Name] = Value; }
    public void EnableField(ref string Name, ref bool Enable) { Enabled[Name] = Enable; }
    public void EnableField(ref string Name, bool Enable) { Enabled[Name] = Enable; }
}

public class Header { public Document objDocumentUI; public object Parent; }

/// <summary>El book abierto: un documento, visto directo y desde su encabezado, y los parámetros generales.</summary>
public class Book
{
    public Document objDocumentUI = new Document();
    public Header BookHeaderXtraUserControlPrincipal;
    public Dictionary<string, string> Parameters = new Dictionary<string, string>();
    public Book() { BookHeaderXtraUserControlPrincipal = new Header { objDocumentUI = objDocumentUI, Parent = this }; }
    public string ParameterGeneralValue(string Name) { return Parameters[Name]; }

    /// <summary>Agrega el campo al encabezado; su sello lleva el valor como nombre de archivo.</summary>
    public CTRL_CheckBox AddField(string Name, string Value)
    {
        objDocumentUI.Fields[Name] = Value;
        return objDocumentUI.RawFieldsHeader[Name] = new CTRL_CheckBox { Field = new Field { FieldName = Name, Stamp = new Stamp { FileName = Value } }, Parent = BookHeaderXtraUserControlPrincipal };
    }

    public bool Dispatch(object Sender, string Hook)
    {
        MethodInfo CommandDispatch = typeof(LORVAVEX.MINETRA.xBook.xBook).GetMethod("CommandDispatch", BindingFlags.NonPublic | BindingFlags.Static);
        return ((Task<bool>)CommandDispatch.Invoke(null, new object[] { this, Sender, Hook })).Result;
    }
}

static class Program
{
    [STAThread]
    static void Main(string[] args)
    {
        GLOBAL.CONFIG = new CLS_ConfigInfo
        {
            SystemConnectionString = "Data Source=127.0.0.1,14330;Initial Catalog=Minetra;User ID=sa;Password=minetra;",
            CFDIServiceUrl = "http://127.0.0.1:5091/"
        };
        var book = new Book();
        foreach (string Key in new[] { "ARCHBookVentasReceptor", "ARCHBookCompras", "ARCHBookVentasEmisor" })
            book.Parameters[Key] = Path.Combine(Environment.GetEnvironmentVariable("MINETRA_OUT") ?? "/tmp/minetra/out", "xbook", Key);
        var sender = new CTRL_CheckBox { Parent = book.BookHeaderXtraUserControlPrincipal };
        sender.Field.FunctionInParameters = args.Length > 1 ? args[1] : "";
        for (int i = 2; i < args.Length; i++)
        {
            string[] pair = args[i].Split(new[] { '=' }, 2);
            if (pair[0] == "Editor") sender.Editor.Text = pair[1];
            else if (pair[0] == "Checked") sender.Editor.Checked = bool.Parse(pair[1]);
            else book.AddField(pair[0], pair[1]);
        }
        Console.WriteLine("{0}: {1}", args[0], book.Dispatch(sender, args[0]));
        Console.WriteLine("Editor = {0}", sender.Editor.Text);
        foreach (var field in book.objDocumentUI.Fields)
            Console.WriteLine("{0} = {1}", field.Key, field.Value);
        foreach (var field in book.objDocumentUI.Enabled)
            Console.WriteLine("{0}: {1}", field.Key, field.Value ? "habilitado" : "deshabilitado");
        foreach (var field in book.objDocumentUI.RawFieldsHeader)
            if (field.Value.Focused) Console.WriteLine("Foco: {0}", field.Key);
    }
}
