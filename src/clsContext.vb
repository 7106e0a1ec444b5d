Imports System.Linq.Expressions
