' Holds one address as plain fields; CEP.PopulaLogradouro fills them from a Logradouros result
' row, turning missing names into empty strings and missing bairro and localidade codes into 0.
Imports System

Partial Public Class CEP
    Structure Logradouro
        Dim Codigo As Integer
        Dim Endereco As String
        Dim Tipo As String
        Dim Logradouro As String
        Dim BairroInicio As String
        Dim BairroInicioAbrev As String
        Dim BairroInicioCodigo As Integer
        Dim BairroFim As String
        Dim BairroFimAbrev As String
        Dim BairroFimCodigo As Integer
        Dim Localidade As String
        Dim LocalidadeCodigo As Integer
        Dim Complemento As String
        Dim UF As String
        Dim CEP As String
    End Structure


End Class
