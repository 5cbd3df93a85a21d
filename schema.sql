-- The shared database of the notes program and its reloader (MariaDB).
CREATE TABLE IF NOT EXISTS fusen (
    id BIGINT AUTO_INCREMENT PRIMARY KEY,
    user VARCHAR(255),
    color INT,
    fcolor INT,
    alpha INT,
    zoomfactor DOUBLE,
    x INT,
    y INT,
    xres INT,
    yres INT,
    memo TEXT,
    rtf MEDIUMTEXT,
    ymd DATE
);

CREATE TABLE IF NOT EXISTS sendlist (
    myid BIGINT,
    fid BIGINT,
    user VARCHAR(255),
    ymd VARCHAR(32)
);

CREATE TABLE IF NOT EXISTS user (
    user VARCHAR(255),
    nickname VARCHAR(255)
);

-- closeflag 1 closes every notes program and starts its reloader; 0 lets them start again.
CREATE TABLE IF NOT EXISTS remoteflag (
    closeflag INT
);
INSERT INTO remoteflag (closeflag) SELECT 0 FROM DUAL WHERE NOT EXISTS (SELECT * FROM remoteflag);
