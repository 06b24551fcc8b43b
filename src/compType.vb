Option Strict On
Option Explicit On

Imports System.Runtime.CompilerServices
