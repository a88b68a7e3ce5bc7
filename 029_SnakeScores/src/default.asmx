<%@ WebService Language="C#" Class="SnakeScores.Scores" %>
