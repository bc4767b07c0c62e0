/*
 * Serializable data object holding one user's Id_personal, Nume and Prenume, Utilizator and Parola
 * strings, Camera and Telefon, the Id_departament and Id_functie ids and an Activ flag. Unlike the
 * classes beside it, each setter assigns directly with no equality check, and no value is
 * validated or trimmed.
 */
using System;


namespace ECRIS.Court.Entities
{
    [Serializable]
    public class UserInfo
    {
        /// <summary>
        /// Each backing field is private by default, sits just above its property, and starts at 0,
        /// null or false until it is set.
        /// </summary>
        int id_personal;

        public int Id_personal
        {
            get { return id_personal; }
            set { id_personal = value; }
        }
        string nume;

        public string Nume
        {
            get { return nume; }
            set { nume = value; }
        }
        string prenume;

        public string Prenume
        {
            get { return prenume; }
            set { prenume = value; }
        }
        int id_departament;

        public int Id_departament
        {
            get { return id_departament; }
            set { id_departament = value; }
        }
        string utilizator;

        public string Utilizator
        {
            get { return utilizator; }
            set { utilizator = value; }
        }	
        string parola;

        public string Parola
        {
            get { return parola; }
            set { parola = value; }
        }
        string camera;

        public string Camera
        {
            get { return camera; }
            set { camera = value; }
        }
        string telefon;

        public string Telefon
        {
            get { return telefon; }
            set { telefon = value; }
        }
        bool activ;

        /// <summary>
        /// Activ defaults to false, so a UserInfo built without setting it reads as inactive.
        /// </summary>
        public bool Activ
        {
            get { return activ; }
            set { activ = value; }
        }
        int id_functie;

        public int Id_functie
        {
            get { return id_functie; }
            set { id_functie = value; }
        }
    }
}
