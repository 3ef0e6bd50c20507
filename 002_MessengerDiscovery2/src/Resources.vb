''' <summary>
''' Loads four status frame images from the General folder under MDMain.DataPath when the class is
''' first used; if any file is missing, type initialization fails and none of the images are
''' available.
''' </summary>
Public Class Resources

    Protected Friend Shared AwailableDPFrame As System.Drawing.Image = System.Drawing.Image.FromFile(MDMain.DataPath & "/General/frame_available.png")
    Protected Friend Shared AwayDPFrame As System.Drawing.Image = System.Drawing.Image.FromFile(MDMain.DataPath & "/General/frame_away.png")
    Protected Friend Shared OfflineDPFrame As System.Drawing.Image = System.Drawing.Image.FromFile(MDMain.DataPath & "/General/frame_offline.png")
    Protected Friend Shared BusyDPFrame As System.Drawing.Image = System.Drawing.Image.FromFile(MDMain.DataPath & "/General/frame_busy.png")

End Class
