Class HomePage

End Class
