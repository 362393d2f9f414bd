''' <summary>
''' Catalogue files as the program writes them. Drives: DATA (attached once, now not), BACKUP
''' (marked broken) and ARCHIVE (excluded from searches).
''' </summary>
Friend Module Catalogs

    ''' <summary>
    ''' Each DRIVE carries a Status (the tests show 0 as normal, 1 as broken and 2 as excluded), and
    ''' DATA's FreeSpace 53687091200 is 50 × 1073741824, shown as 50.00GB. FolderAmount is the sum
    ''' of a folder's files, e.g. music 400 = 200 + 200. QUERYITEM paths carry no drive letter, and
    ''' gone.mp3 exists only as a saved hit. The first EXTPROG draws on favourites folder 音楽, the
    ''' second on a WORDS list with IncludeExDrive True; both have an empty XmlFile, which one test
    ''' replaces with a path.
    ''' </summary>
    Public Const Version2 As String =
"<?xml version=""1.0"" encoding=""UTF-8""?>
<DOC>
  <ENVIRONMENT Version=""2.0"" />
  <COMPUTER>
    <DRIVE VolumeName=""DATA"" VolumeNumber=""1111"" DriveType=""3"" DiskSpace=""107374182400"" FreeSpace=""53687091200"" Status=""0"" DriveLetter=""E:"">
      <FOLDER FolderFullName=""E:\music"" FolderName=""music"" FolderAmount=""400"" LastWriteTime=""2020/01/02 03:04:05"">
        <FILE FileFullPath=""E:\music"" FileName=""song.mp3"" FileSize=""200"" LastWriteTime=""2020/01/02 03:04:05"" />
        <FILE FileFullPath=""E:\music"" FileName=""other.mp3"" FileSize=""200"" LastWriteTime=""2020/01/02 03:04:05"" />
      </FOLDER>
      <FOLDER FolderFullName=""E:\docs"" FolderName=""docs"" FolderAmount=""3000"" LastWriteTime=""2020/01/02 03:04:05"">
        <FILE FileFullPath=""E:\docs"" FileName=""メモ.txt"" FileSize=""1500"" LastWriteTime=""2020/01/02 03:04:05"" />
        <FILE FileFullPath=""E:\docs"" FileName=""copy.txt"" FileSize=""1500"" LastWriteTime=""2020/01/02 03:04:05"" />
      </FOLDER>
      <FILE FileFullPath=""E:\"" FileName=""readme.txt"" FileSize=""50"" LastWriteTime=""2020/01/02 03:04:05"" />
      <FILE FileFullPath=""E:\"" FileName=""big.bin"" FileSize=""1000"" LastWriteTime=""2020/01/02 03:04:05"" />
    </DRIVE>
    <DRIVE VolumeName=""BACKUP"" VolumeNumber=""2222"" DriveType=""3"" DiskSpace=""1073741824"" FreeSpace=""0"" Status=""1"" DriveLetter="""">
      <FILE FileFullPath=""F:\"" FileName=""song.mp3"" FileSize=""200"" LastWriteTime=""2020/01/02 03:04:05"" />
    </DRIVE>
    <DRIVE VolumeName=""ARCHIVE"" VolumeNumber=""3333"" DriveType=""5"" DiskSpace=""1073741824"" FreeSpace=""0"" Status=""2"" DriveLetter="""">
      <FILE FileFullPath=""G:\"" FileName=""song.wav"" FileSize=""999"" LastWriteTime=""2020/01/02 03:04:05"" />
    </DRIVE>
  </COMPUTER>
  <QUERYROOT>
    <QUERYFOLDER QueryFolderName=""音楽"">
      <QUERY QueryText=""mp3$"" QueryDate=""2020/01/02 03:04:05"">
        <QUERYITEM IsFolder=""False"" VolumeName=""DATA"" VolumeNumber=""1111"" FileName=""gone.mp3"" FileFullPath=""\music"" FileSize=""1"" LastWriteTime=""2020/01/02 03:04:05"" />
        <QUERYITEM IsFolder=""False"" VolumeName=""BACKUP"" VolumeNumber=""2222"" FileName=""song.mp3"" FileFullPath=""\"" FileSize=""200"" LastWriteTime=""2020/01/02 03:04:05"" />
        <QUERYITEM IsFolder=""False"" VolumeName=""ARCHIVE"" VolumeNumber=""3333"" FileName=""old.mp3"" FileFullPath=""\"" FileSize=""1"" LastWriteTime=""2020/01/02 03:04:05"" />
      </QUERY>
      <QUERY QueryText=""^music$"" QueryDate=""2020/01/02 03:04:05"" />
    </QUERYFOLDER>
    <QUERYFOLDER QueryFolderName=""文書"" />
  </QUERYROOT>
  <EXTPROGROOT>
    <EXTPROG Name=""一覧"" QueryFolderName=""音楽"" XmlFile="""" MountDriveOnly=""False"" IncludeExDrive=""False"" ProgramKind=""2"" Program=""実行しない"" DisplayWindow=""True"">
      <WORDS />
      <PARAMS />
    </EXTPROG>
    <EXTPROG Name=""検索語"" QueryFolderName=""(検索フォルダの一部)"" XmlFile="""" MountDriveOnly=""False"" IncludeExDrive=""True"" ProgramKind=""2"" Program=""実行しない"" DisplayWindow=""True"">
      <WORDS>
        <WORD Text=""\.wav$"" />
      </WORDS>
      <PARAMS />
    </EXTPROG>
  </EXTPROGROOT>
</DOC>"

    ''' <summary>
    ''' A version 1.0 file: no environment element, folders in no order and without amounts, and a
    ''' flat list of queries.
    ''' </summary>
    Public Const Version1 As String =
"<?xml version=""1.0"" encoding=""UTF-8""?>
<DOC>
  <COMPUTER>
    <DRIVE VolumeName=""OLDDISK"" VolumeNumber=""4444"" DriveType=""3"" DiskSpace=""1073741824"" FreeSpace=""0"" DriveLetter=""C:"">
      <FOLDER FolderFullName=""C:\zeta"" FolderName=""zeta"" LastWriteTime=""2010/01/02 03:04:05"" />
      <FOLDER FolderFullName=""C:\Alpha"" FolderName=""Alpha"" LastWriteTime=""2010/01/02 03:04:05"">
        <FOLDER FolderFullName=""C:\Alpha\inner"" FolderName=""inner"" LastWriteTime=""2010/01/02 03:04:05"">
          <FILE FileFullPath=""C:\Alpha\inner"" FileName=""a.dat"" FileSize=""30"" LastWriteTime=""2010/01/02 03:04:05"" />
        </FOLDER>
        <FILE FileFullPath=""C:\Alpha"" FileName=""b.dat"" FileSize=""12"" LastWriteTime=""2010/01/02 03:04:05"" />
      </FOLDER>
      <FOLDER FolderFullName=""C:\beta"" FolderName=""beta"" LastWriteTime=""2010/01/02 03:04:05"" />
    </DRIVE>
  </COMPUTER>
  <QUERYROOT>
    <QUERY QueryText=""dat"" QueryDate=""2010/01/02 03:04:05"" />
    <QUERY QueryText=""zeta"" QueryDate=""2010/01/02 03:04:05"" />
  </QUERYROOT>
</DOC>"

End Module
