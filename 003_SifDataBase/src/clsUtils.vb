' An empty class; it only imports the ADOX and ADODB libraries.
Imports ADOX
Imports ADODB

Public Class clsUtils
End Class
