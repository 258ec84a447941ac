Imports System.Windows
