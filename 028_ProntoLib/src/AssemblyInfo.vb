Imports System
Imports System.Reflection
Imports System.Runtime.InteropServices

' Allgemeine Informationen über eine Assembly werden über die folgenden 
' Attribute gesteuert. Ändern Sie diese Attributwerte, um die Informationen zu ändern,
' die mit einer Assembly verknüpft sind.

<Assembly: AssemblyTitle("ProntoLib")> 
<Assembly: AssemblyDescription("Lowlevel access to driver and device")> 
<Assembly: AssemblyConfiguration("")> 
<Assembly: AssemblyCompany("Zaltaria")> 
<Assembly: AssemblyProduct("Pronto")> 
<Assembly: AssemblyCopyright("Copyright © 2011")> 
<Assembly: AssemblyTrademark("")> 
<Assembly: AssemblyCulture("")> 

' Durch Festlegen von ComVisible auf "false" werden die Typen in dieser Assembly unsichtbar 
' für COM-Komponenten. Wenn Sie von einem Typ in dieser Assembly
' auf COM zugreifen müssen, legen Sie das ComVisible-Attribut für diesen Typ auf "true" fest.
<Assembly: ComVisible(False)> 

' Die folgende GUID bestimmt die ID der Typbibliothek, wenn dieses Projekt für COM verfügbar gemacht wird
<Assembly: Guid("22cca1bb-eaa4-4131-9875-5758ab9ceb60")> 

' Versionsinformationen für eine Assembly bestehen aus den folgenden vier Werten:
'
'      Hauptversion
'      Nebenversion 
'      Buildnummer
'      Revision
'
' Sie können alle Werte angeben oder die standardmäßigen Build- und Revisionsnummern 
' übernehmen, indem Sie "*" wie unten gezeigt verwenden:
<Assembly: AssemblyVersion("5.0.4.6")> 
<Assembly: AssemblyFileVersion("5.0.4.6")> 
