-- SQL Server script for the IxneVo data layer: the tables OrmDataSet (Data.vb) describes and sp_PlaySong.
-- The connection string is the appSettings key "dsn".
CREATE TABLE [DJMusic] (
	[IncNo] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[FilePath] nvarchar(500) NOT NULL,
	[Filename] nvarchar(255) NOT NULL,
	[Title] nvarchar(254) NULL,
	[Artist] nvarchar(254) NULL,
	[Album] nvarchar(254) NULL,
	[Comment] nvarchar(2000) NULL,
	[Genre] nvarchar(254) NOT NULL DEFAULT (''),
	[Mood] nvarchar(254) NULL,
	[TrackNo] nvarchar(2) NULL,
	[DriveLabel] nvarchar(50) NULL,
	[BPM] smallint NOT NULL DEFAULT (0),
	[Rating] smallint NOT NULL DEFAULT (0),
	[MSNRating] smallint NOT NULL DEFAULT (0),
	[CueIn] float NOT NULL DEFAULT (0),
	[CueOut] float NOT NULL DEFAULT (0),
	[TrackLength] smallint NOT NULL DEFAULT (0),
	[PostIn] float NOT NULL DEFAULT (0),
	[PostOut] float NOT NULL DEFAULT (0),
	[TrackYear] int NOT NULL DEFAULT (0),
	[PlayCount] int NOT NULL DEFAULT (0),
	[LastPlayed] datetime NULL
)
GO
CREATE TABLE [AudioPlay] (
	[AudioID] int NOT NULL,
	[PlayDate] datetime NOT NULL,
	PRIMARY KEY ([AudioID], [PlayDate])
)
GO
-- Records one play of a song and returns its row.
CREATE PROCEDURE [sp_PlaySong] @IncNo int AS
	DECLARE @now datetime
	SET @now = GETDATE()
	INSERT INTO [AudioPlay] ([AudioID], [PlayDate]) VALUES (@IncNo, @now)
	UPDATE [DJMusic] SET [PlayCount] = [PlayCount] + 1, [LastPlayed] = @now WHERE [IncNo] = @IncNo
	SELECT * FROM [DJMusic] WHERE [IncNo] = @IncNo
GO
